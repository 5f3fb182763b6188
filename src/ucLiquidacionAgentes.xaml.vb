' Shows one agent settlement record, either new or loaded by id, inside the host application's
' tsUserControl framework. ObtieneBD creates the data context and keeps it in bd, which the
' loading, permission, printing and link code all read, so that call must come first.
' EstableceDCPrincipal binds the record as DataContext and fills the grids: receipts, agrarian
' policies linked through commission history, Verifactu registrations and payment regularizations.
' Link clicks in those grids open related records or export stored Verifactu XML, and printing
' picks an invoice template from an agent flag.
Imports System.Windows
Imports bdGestionSeltefen
Imports tsWPF
Imports tsWPF.Comun
Imports DevExpress.Xpf.Grid
Public Class ucLiquidacionAgentes
    Inherits tsUserControl
    Private bd As gestionseltefenEntities
    ''' <summary>
    ''' Id of the record to load; Nothing means a new record should be created.
    ''' </summary>
    Friend _idLiquidacionAgentes As Integer?
    ''' <summary>
    ''' Record currently bound as DataContext, also read by the link, print and after-save handlers.
    ''' </summary>
    Private ra As bdGestionSeltefen.liquidacionesagentes
    Public Sub New(Optional idLiquidacionAgentes As Integer? = Nothing)
        MyBase.New()
        Me.InitializeComponent()

        _idLiquidacionAgentes = idLiquidacionAgentes
    End Sub

    Public Overrides ReadOnly Property idRegistroAplicacionActual As String
        Get
            ' A new record has no usable id yet, so the key is fixed; otherwise it is the prefix
            ' plus the id, e.g. 42 gives "LiquidacionAgente.42".
            If Estado = EstadosAplicacion.Insertar Then
                Return "LiquidacionAgente.Nuevo"
            Else
                Return "LiquidacionAgente." & CType(Me.DataContext, liquidacionesagentes).idLiquidacionAgente.ToString
            End If
        End Get
    End Property

    Public Overrides ReadOnly Property DescripcionRegistro As String
        Get
            Return "Liquidacion Agentes"
        End Get
    End Property

    Public Overrides ReadOnly Property NombreTablaBase As String
        Get
            Return "liquidacionesagentes"
        End Get
    End Property

    ''' <summary>
    ''' Offers a single FACTURA template whose id 0 matches the only Case handled in the print
    ''' handler, and preselects it.
    ''' </summary>
    Public Overrides Sub EstableceDataContextSecundarios(Optional Background As Boolean = False)
        Dim _plantillas As New List(Of tsWPF.Plantilla)
        Dim _plantilla1 As New tsWPF.Plantilla With {.Descripcion = "FACTURA", .idPlantilla = 0}
        _plantillas.Add(_plantilla1)



        ContenedorAplicacion.cbPlantillaAImprimir.ItemsSource = _plantillas
        ContenedorAplicacion.bePlantilla.EditValue = _plantillas.First.idPlantilla
    End Sub

    Public Overrides Sub EstableceTitulo()
        docpanel.Caption = "Liquidación Agentes"
    End Sub


    Public Overrides Sub Cargado()
        tvRecibos.ShowSearchPanel(False)
    End Sub
    Public Overrides Function EstableceDCPrincipal(Optional Background As Boolean = False, Optional FuerzaNuevo As Boolean = False, Optional Refrescar As Boolean = False) As EstadosAplicacion
        Dim numeroLiquidacion As String
        ' FuerzaNuevo takes precedence over a stored id. A new record gets the enumeration coded
        ' "TIPLIQAG.LIQOBJ", and First throws if that row is absent.
        If FuerzaNuevo OrElse Not _idLiquidacionAgentes.HasValue Then
            ra = New bdGestionSeltefen.liquidacionesagentes()
            ra.enumeraciones = bd.enumeraciones.First(Function(x) x.Codigo = "TIPLIQAG.LIQOBJ")
            EstableceDCPrincipal = EstadosAplicacion.Insertar
        Else
            Dim idLiquidacion = _idLiquidacionAgentes.Value
            ' First throws if no settlement has this id.
            ra = bd.liquidacionesagentes.First(Function(X) X.idLiquidacionAgente = idLiquidacion)
            EstableceDCPrincipal = EstadosAplicacion.Modificar
        End If

        Me.DataContext = ra
        gcRecibos.ItemsSource = ra.liquidacionesagenterecibos.ToList
        ' Commission history keeps the settlement number as text, so the id is converted to match
        ' it, e.g. 42 matches numeroLiquidacion "42".
        numeroLiquidacion = ra.idLiquidacionAgente.ToString
        Dim idsPolizasAgrario = bd.historicocomisiones.Where(Function(x) x.numeroLiquidacion = numeroLiquidacion).Select(Function(x) x.polizasagrario).Select(Function(x) x.idPolizaAgrario).ToList
        ' Policy ids are collected first so the extended view can be filtered by them, newest
        ' policy date first and then by policy descending.
        Dim polizas = bd.vf_polagrextendidas.Where(Function(x) idsPolizasAgrario.Contains(x.idPolizaAgrario)).OrderByDescending(Function(x) x.fechaPoliza).ThenByDescending(Function(x) x.poliza).ToList
        gcPolizasAgrario.ItemsSource = polizas

        ' Only registrations of the LiquidacionAgentes application for this record's id, in
        ' registration order.
        gcVerifactu.ItemsSource = bd.registrosverifactu.Where(Function(x) x.idAplicacion = ra.idLiquidacionAgente AndAlso x.Aplicacion = registrosverifactu.AplicacionEnum.LiquidacionAgentes).OrderBy(Function(X) X.idRegistro).ToList
        ' Bound to the live navigation collection instead of a ToList snapshot like the other
        ' grids.
        gcRegularizacionesAgente.ItemsSource = ra.regularizacionespagosagentes

        Return EstableceDCPrincipal
    End Function
    Public Overrides Function ObtieneBD() As Object
        ' bd is assigned only here.
        bd = gestionseltefenEntities.NuevoContexto(False, False, True, Nothing, True, Nothing)
        Return bd
    End Function

    Public Overrides Function ObtienePermisos() As tsWPF.Permisos
        ' Permissions come from the accounting area for the current user, but delete and modify
        ' are then switched off whatever that returns.
        Dim _p = Utilidades.ObtienePermisos(bd, "AP.CONTABILIDAD", Utilidades.dsc.idUsuario)
        _p.Eliminar = False
        _p.Modificar = False
        Return _p
    End Function

    Private Sub ucLiquidacionAgentes_Enlazar(ByVal Celda As DevExpress.Xpf.Grid.EditGridCellData, ByVal Defecto As Boolean) Handles Me.Enlazar
        ' Field names are lowercased before matching, and any column not listed is treated as the
        ' receipts grid link.
        Select Case Celda.Column.FieldName.ToLower
            Case "poliza"
                ' Uses the grid's current row, so the clicked row is assumed to be the selected
                ' one.
                Dim idPolizaAgrario = DirectCast(gcPolizasAgrario.CurrentItem, bdGestionSeltefen.vf_polagrextendidas).idPolizaAgrario
                Dim _ap As New ucPolizaAgrario(idPolizaAgrario)
                FuncionesDinamicas.AbrirAp(_ap, "")
            Case "verpeticion"
                Dim rv As bdGestionSeltefen.registrosverifactu = CType(gcVerifactu.CurrentItem, bdGestionSeltefen.registrosverifactu)
                If rv.idRespuestaVerifactu IsNot Nothing Then
                    ' Suggests a file name stamped with the request time, e.g. 2024-03-05 14:07:09
                    ' gives "...20240305140709.xml", writes the stored bytes as they are, then
                    ' opens the file with its default program.
                    Dim sfd As New Microsoft.Win32.SaveFileDialog
                    sfd.FileName = "Petición Verifactu " & rv.peticionesverifactu.FechaHoraPeticion.ToString("yyyyMMddHHmmss") & ".xml"
                    sfd.Filter = "Fichero XML|*.xml"
                    sfd.DefaultExt = ".xml"
                    If sfd.ShowDialog Then
                        System.IO.File.WriteAllBytes(sfd.FileName, rv.peticionesverifactu.Peticion)
                        Process.Start(sfd.FileName)
                    End If
                Else
                    DevExpress.Xpf.Core.DXMessageBox.Show("No existe petición para este registro.", "Atención", MessageBoxButton.OK, MessageBoxImage.Exclamation)
                End If
            Case "verrespuesta"
                Dim rv As bdGestionSeltefen.registrosverifactu = CType(gcVerifactu.CurrentItem, bdGestionSeltefen.registrosverifactu)
                ' Both the response link and its stored content must exist; the response time is
                ' then read with .Value, which assumes it is set.
                If rv.idRespuestaVerifactu IsNot Nothing AndAlso rv.peticionesverifactu.Respuesta IsNot Nothing Then
                    Dim sfd As New Microsoft.Win32.SaveFileDialog
                    sfd.FileName = "Respuesta Verifactu " & rv.peticionesverifactu.FechaHoraRespuesta.Value.ToString("yyyyMMddHHmmss") & ".xml"
                    sfd.Filter = "Fichero XML|*.xml"
                    sfd.DefaultExt = ".xml"
                    If sfd.ShowDialog Then
                        System.IO.File.WriteAllBytes(sfd.FileName, rv.peticionesverifactu.Respuesta)
                        Process.Start(sfd.FileName)
                    End If
                Else
                    DevExpress.Xpf.Core.DXMessageBox.Show("No existe respuesta para este registro.", "Atención", MessageBoxButton.OK, MessageBoxImage.Exclamation)
                End If
            Case "validarqr"
                ' Opens the record's QR link with the shell's default handler.
                Process.Start(ra.EnlaceQR)
            Case Else
                Dim _ap As New ucRecibo(CType(gcRecibos.CurrentItem, bdGestionSeltefen.liquidacionesagenterecibos).idRecibo, Nothing, Nothing)
                FuncionesDinamicas.AbrirAp(_ap, "")
        End Select
    End Sub

    Private Sub ucLiquidacionAgentes_ImprimirPlantilla(sender As Object, e As DevExpress.Xpf.Bars.ItemClickEventArgs, idPlantilla As Integer) Handles Me.ImprimirPlantilla
        ' Only template 0 is handled; any other id does nothing.
        Select Case idPlantilla
            Case 0
                Dim _correspondencias = bdGestionSeltefen.CombinacionCorrespondencia.Utilidades.ObtieneCCFacturaAG(Me.ra, False)
                Dim _idPlantilla As Integer
                ' The agent's SinAcreditacion flag chooses between the two invoice template codes,
                ' and First throws if the chosen code is missing.
                If ra.agentes.SinAcreditacion Then
                    _idPlantilla = bd.plantillas.First(Function(x) x.Codigo = "FACTURACIVA").idPlantilla
                Else
                    _idPlantilla = bd.plantillas.First(Function(x) x.Codigo = "FACTURASIVA").idPlantilla
                End If

                Informes.ImprimeXtraReport(bd, _idPlantilla, _correspondencias)
        End Select

    End Sub
    ' Keeps the saved record's id, so a refresh reloads it, a new one included.
    Private Sub ucLiquidacionAgentes_GuardaId(sender As Object, e As DevExpress.Xpf.Bars.ItemClickEventArgs, OpcionGuardado As Integer) Handles Me.DespuesGuardar
        _idLiquidacionAgentes = ra.idLiquidacionAgente
    End Sub
End Class
