' Shows one existing company settlement payment, lists the receipt rows linked to it in a grid,
' and opens related records from links. ObtieneBD creates the entity context in bd, and
' EstableceDCPrincipal then uses it with the id from the constructor to load the payment into
' DataContext, so the context must exist before loading. EstableceTitulo and the link handlers
' cast DataContext to pagosliquidacionescias, so they rely on that load having happened. New
' payments are refused outright.
Imports System.ComponentModel
Imports System.Data.Objects
Imports System.Data.Objects.DataClasses
Imports System.Linq
Imports System.Windows
Imports System.Windows.Controls
Imports bdGestionSeltefen
Imports DevExpress.Xpf.Bars
Imports DevExpress.Xpf.Editors
Imports DevExpress.Xpf.Grid
Imports DevExpress.Xpf.LayoutControl
Imports tsWPF
Imports tsWPF.Comun
Imports tsWPF.Utilidades_WPF


Public Class ucPagoLiquidacionesCia
    Inherits tsUserControl


    ''' <summary>
    ''' Shared entity context: replaced by each ObtieneBD call and read by loading and permission
    ''' lookup.
    ''' </summary>
    Private bd As gestionseltefenEntities
    ''' <summary>
    ''' A payment id, or Nothing for a new record; it drives loading, the record identifier and the
    ''' title.
    ''' </summary>
    Friend _idPago As Integer?

    Public Overrides Sub Cargado()
        Me.Tipo_ucControlBusqueda = GetType(ucPagosLiquidacionesCias)
    End Sub


    Public Overrides Sub EstableceDataContextSecundarios(Optional ByVal Background As Boolean = False)

    End Sub

    Public Overrides Function EstableceDCPrincipal(Optional ByVal Background As Boolean = False, Optional ByVal FuerzaNuevo As Boolean = False, Optional ByVal Refrescar As Boolean = False) As EstadosAplicacion
        ' Both a forced new record and a missing id end here, so this screen only ever opens saved
        ' payments.
        If FuerzaNuevo OrElse Not _idPago.HasValue Then
            Throw New Exception("NO SE PUEDE GENERAR PAGOS NUEVOS")
        Else
            With bd
                ' First throws when no payment has this id, so an unknown id stops loading before
                ' anything is bound.
                Dim pago As pagosliquidacionescias = (From x In .pagosliquidacionescias Where x.idPago = _idPago).First
                ' Rows are the extended view entries for this payment ordered by settlement id;
                ' ToList runs the query once, so the grid keeps that snapshot until the next load.
                gcRecibos.ItemsSource = (From x In .vf_liquidacionesrecibosextendidas Where x.idPagoLiquidacionCia = pago.idPago Order By x.idLiquidacionCia).ToList

                Me.DataContext = pago
                ' A successful load always reports Editando, the state EstableceTitulo checks to
                ' show the id.
                Return EstadosAplicacion.Editando
            End With
        End If
    End Function

    Public Overrides Function ObtieneBD() As Object
        ' Each call builds a fresh context and overwrites bd, so entities loaded earlier belong to
        ' the previous one.
        bd = gestionseltefenEntities.NuevoContexto(False, False, True, Nothing, True, Nothing)
        Return bd
    End Function

    Public Overrides ReadOnly Property NombreTablaBase As String
        Get
            Return "pagosliquidacionescias"
        End Get
    End Property

    Public Overrides ReadOnly Property idRegistroAplicacionActual As String
        Get
            ' Devuelve la Propiedad del registro principal del data context
            If _idPago.HasValue Then
                ' For id 42 this yields "PagoLiquidacionCia: 42".
                Return "PagoLiquidacionCia: " & _idPago.Value.ToString
            Else
                Return "PagoLiquidacionCia.Nuevo"
            End If
        End Get
    End Property

    Public Overrides ReadOnly Property DescripcionRegistro() As String
        Get
            Return "Pago Liquidación Cía."
        End Get
    End Property

    Public Sub New(ByVal idPago As Integer?)
        InitializeComponent()
        _idPago = idPago
    End Sub

    Public Overrides Sub EstableceTitulo()
        ' When editing, the caption and tag carry the id, such as "Pago Liquidaciones Cía 42"; any
        ' other state shows the "Nuevo" text.
        If Estado = EstadosAplicacion.Editando Then
            With DirectCast(Me.DataContext, pagosliquidacionescias)
                Me.docpanel.Caption = "Pago Liquidaciones Cía " & .idPago.ToString
                Me.docpanel.Tag = "Pago Liquidaciones Cía " & .idPago.ToString
            End With
        Else
            Me.docpanel.Caption = "Pago Liquidaciones Cía Nuevo"
            Me.docpanel.Tag = "Pago Liquidaciones Cía Nuevo"
        End If
    End Sub

    Public Overrides Function ObtienePermisos() As tsWPF.Permisos
        ' Permissions are read through bd for the "AP.CONTABILIDAD" key and the current user, so
        ' bd must already be set.
        Return Utilidades.ObtienePermisos(bd, "AP.CONTABILIDAD", Utilidades.dsc.idUsuario)
    End Function

    Private Sub ap_ValidarControl(sender As Object, e As ValidationEventArgs, ByRef ev As ErrorValidacion, ByRef ValorOriginalCambiado As Object) Handles Me.ValidarControl

    End Sub

    Private Sub ap_DespuesGuardar(sender As Object, e As ItemClickEventArgs, OpcionGuardado As Integer) Handles Me.DespuesGuardar

    End Sub

    Private Sub ap_Enlazar(Celda As EditGridCellData, Defecto As Boolean) Handles Me.Enlazar
        ' The record opened is taken from the grid's current row, and the column name is compared
        ' in lower case; clicks on other columns do nothing.
        With DirectCast(gcRecibos.CurrentItem, vf_liquidacionesrecibosextendidas)
            Select Case Celda.Column.FieldName.ToLower
                Case "codigorecibo"
                    AbrirAp(New ucRecibo(CInt(.idRecibo), Nothing, Nothing), "")
                Case "numeropoliza"
                    AbrirAp(New ucPolizaSG(CInt(.idPoliza), Nothing, Nothing), "")
            End Select
        End With


    End Sub

    Private Sub ap_EstadoCambiado(ByVal EstadoAnterior As EstadosAplicacion, ByVal EstadoNuevo As EstadosAplicacion) Handles Me.EstadoCambiado


        Select Case EstadoNuevo
            Case EstadosAplicacion.Editando
            Case Else



        End Select


    End Sub

    Private Sub ap_AntesGuardar(sender As Object, e As ItemClickEventArgs, ByRef Cancelar As Boolean, ByRef MensajesError As Hashtable, OpcionGuardado As Integer) Handles Me.AntesGuardar

    End Sub

    Private Sub hlAsiento_Click(sender As Object, e As RoutedEventArgs)
        With DirectCast(Me.DataContext, pagosliquidacionescias)
            ' The journal screen opens only when the payment has an accounting entry.
            If .idAsiento.HasValue Then
                AbrirAp(New ucDiario(.idAsiento), OtrosParametros)
            End If
        End With
    End Sub

    Private Sub hlFichero_Click(sender As Object, e As RoutedEventArgs)
        With DirectCast(Me.DataContext, pagosliquidacionescias)
            If .idFicheroSEPA.HasValue Then
                ' The stored file bytes are written to a path obtained for the "xml" extension and
                ' then opened with Process.Start.
                Dim f = Comun.ObtieneFicheroAleatorio("xml")
                System.IO.File.WriteAllBytes(f, .ficheros.Fichero)
                Process.Start(f)
            End If
        End With
    End Sub

    Private Sub hlCorreo_Click(sender As Object, e As RoutedEventArgs)
        With DirectCast(Me.DataContext, pagosliquidacionescias)
            If .idCorreo.HasValue Then

            End If
        End With
    End Sub


    Private Sub ucPagoLiquidacionesCia_CampoActualizado(sender As Object, e As System.Windows.Data.DataTransferEventArgs) Handles Me.CampoActualizado
        ' The parent of sender is reached late-bound to read its propiedadests; when it holds no
        ' properties the change is ignored.
        Dim prop As PropiedadesTS = sender.parent.propiedadests
        If prop IsNot Nothing Then
            With DirectCast(Me.DataContext, pagosliquidacionescias)
                Select Case prop.NombreCampo.ToLower
                    ' A change to importeregularizacion makes the payment run
                    ' ActualizaImportePago.
                    Case "importeregularizacion"
                        .ActualizaImportePago()
                End Select
            End With
        End If
    End Sub

End Class
