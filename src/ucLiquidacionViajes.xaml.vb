' Edits a single liquidacionesviajes record and the destinos rows attached to it, on top of an
' entity context. ObtieneBD creates that context, and every later query depends on it.
' EstableceDCPrincipal then either builds a new record with defaults or loads an existing one by
' id, and sets it as DataContext and as ra. EstableceDataContextSecundarios and EstableceTitulo
' read ra, so they rely on that load having run. After a save, the new id is kept so that reloads
' fetch the stored row. Edits to the amount fields recompute TotalJustificado.
Imports tsWPF
Imports bdGestionSeltefen
Imports tsl5
Imports DevExpress.Xpf.Grid
Imports DevExpress.Xpf.Editors
Imports DevExpress.Xpf.LayoutControl
Imports DevExpress.Xpf.Bars
Imports DevExpress.Xpf.Printing

Public Class ucLiquidacionViajes
    Inherits tsUserControl

    ''' <summary>
    ''' Assigned only in ObtieneBD, which must run before any other override that queries through
    ''' it.
    ''' </summary>
    Private bd As gestionseltefenEntities

    ''' <summary>
    ''' Nothing means a new record is created on load; a value selects the existing row that
    ''' EstableceDCPrincipal fetches.
    ''' </summary>
    Public Sub New(Optional idLiquidacionViajes As Integer? = Nothing)
        MyBase.New()

        ' Llamada necesaria para diseñador.
        InitializeComponent()

        ' Agregue cualquier inicialización después de la llamada a InitializeComponent().
        _idLiquidacionViajes = idLiquidacionViajes
    End Sub
    ''' <summary>
    ''' Set here and again after each save, so a later reload with FuerzaNuevo False fetches the
    ''' stored row instead of starting another new one.
    ''' </summary>
    Friend _idLiquidacionViajes As Integer?

    Dim ra As liquidacionesviajes

    ''' <summary>
    ''' For record 42 this yields "LiquidacionViajes.42", which is the same format EstableceTitulo
    ''' writes into docpanel.Tag.
    ''' </summary>
    Public Overrides ReadOnly Property idRegistroAplicacionActual As String
        Get
            If Estado = tsWPF.Comun.EstadosAplicacion.Nuevo Then
                Return "LiquidacionViajes.Nuevo"
            Else
                Return "LiquidacionViajes." & DirectCast(DataContext, liquidacionesviajes).idLiquidacionesViajes.ToString
            End If
        End Get
    End Property
    Public Overrides ReadOnly Property DescripcionRegistro As String
        Get
            Return "Liquidaciones Viajes"
        End Get
    End Property
    Public Overrides ReadOnly Property NombreTablaBase As String
        Get
            Return "liquidacionesviajes"
        End Get
    End Property


    Public Overrides Sub EstableceDataContextSecundarios(Optional Background As Boolean = False)
        cbCargoA.ItemsSource = (From X In bd.enumeraciones Where X.gruposenumeraciones.Grupo = "CCA" Order By X.Descripcion).ToList

        ' The id is copied into a local so the query compares a plain value. Active users plus the
        ' record's own user are listed, so a deregistered assignee still appears.
        Dim idUsuario = ra.idUsuario
        cbUsuarios.ItemsSource = (From x In bd.usuarios Where (x.idUsuario = idUsuario Or x.FechaBaja Is Nothing) Order By x.Nombre).ToList

        ' The first template of the group is preselected. If the list is empty, the previous
        ' selection is left untouched.
        Dim Lp = Comun.ObtienePlantillas(bd, {"GRUPLA.LIQVIA"}, False)
        ContenedorAplicacion.cbPlantillaAImprimir.ItemsSource = Lp
        If Lp.Count > 0 Then ContenedorAplicacion.bePlantilla.EditValue = Lp.First.idPlantilla
    End Sub

    Public Overrides Sub EstableceTitulo()
        If Estado = tsWPF.Comun.EstadosAplicacion.Existente Then
            docpanel.Caption = "Liquidación Viajes. " & ra.idLiquidacionesViajes.ToString
            docpanel.Tag = "LiquidacionViajes." & ra.idLiquidacionesViajes.ToString
        Else
            docpanel.Caption = "Liquidación Viajes Nueva"
            docpanel.Tag = "LiquidacionViajes.Nuevo"
        End If
    End Sub

    Public Overrides Sub Cargado()
        tvDestinos.ShowSearchPanel(False)
    End Sub

    Public Overrides Function EstableceDCPrincipal(Optional Background As Boolean = False, Optional FuerzaNuevo As Boolean = False, Optional Refrescar As Boolean = False) As tsWPF.Comun.EstadosAplicacion
        Dim e As tsWPF.Comun.EstadosAplicacion
        ' FuerzaNuevo starts a blank record even when an id was supplied.
        If FuerzaNuevo OrElse Not _idLiquidacionViajes.HasValue Then
            ra = New liquidacionesviajes
            ra.FechaIntroduccion = DateTime.Now
            ra.FechaLlegada = DateTime.Now
            ra.FechaSalida = DateTime.Now
            ' First throws if no enumeration has code CCA.SELTEFEN.
            ra.ConCargoA = (From X In bd.enumeraciones Where X.Codigo = "CCA.SELTEFEN").First.idEnumeracion
            ' New records are assigned to the session's current user.
            ra.idUsuario = Utilidades.dsc.idUsuario
            e = tsWPF.Comun.EstadosAplicacion.Nuevo
        Else
            Dim idLiquidacionViajes = _idLiquidacionViajes.Value
            ' First throws if no row has this id.
            ra = (From X In bd.liquidacionesviajes Where X.idLiquidacionesViajes = idLiquidacionViajes).First
            e = tsWPF.Comun.EstadosAplicacion.Existente
        End If
        DataContext = ra

        ' The grid is bound straight to the entity's destinos collection rather than to a copy of
        ' it.
        gcDestinos.ItemsSource = ra.destinos
        Return e
    End Function

    Public Overrides Function ObtieneBD() As Object
        bd = gestionseltefenEntities.NuevoContexto(False, False, True, Nothing, True, Nothing)
        Return bd
    End Function

    Public Overrides Function ObtienePermisos() As tsWPF.Permisos
        ' Permissions come from the "AP.ADMINISTRATIVOS" entry for the current user.
        Return Utilidades.ObtienePermisos(bd, "AP.ADMINISTRATIVOS", Utilidades.dsc.idUsuario)
    End Function

    Private Sub BtConcepto_DefaultButtonClick(sender As Object, e As Windows.RoutedEventArgs)
        Dim r = DirectCast(DataContext, liquidacionesviajes)
        ' With no current row, a new one is added, which also raises InitNewRow.
        If gcDestinos.CurrentItem Is Nothing Then
            tvDestinos.AddNewRow()
        End If
        Dim d = DirectCast(gcDestinos.CurrentItem, destinos)
    End Sub

    Private Sub ucLiquidacionViajes_ImprimirPlantilla(sender As Object, e As ItemClickEventArgs, idPlantilla As Integer) Handles Me.ImprimirPlantilla
        ' Saving runs first, and printing continues only when Guardar returns False.
        If Not Guardar(Nothing, Nothing, True, True, 0) Then

            Dim tg = (From p In bd.plantillas Where p.idPlantilla = idPlantilla).First.enumeraciones.Codigo
            Dim r = DirectCast(DataContext, liquidacionesviajes)
            Dim lr As New List(Of liquidacionesviajes)
            lr.Add(r)
            ' Only templates whose enumeration code is GRUPLA.LIQVIA print; any other code does
            ' nothing.
            Select Case tg

                Case "GRUPLA.LIQVIA"
                    Informes.ImprimeXtraReport(bd, idPlantilla, lr)

            End Select
        End If
    End Sub
    Private Sub ucLiquidacionViajes_DespuesGuardar(sender As Object, e As ItemClickEventArgs, OpcionGuardado As Integer) Handles Me.DespuesGuardar
        Dim r = DirectCast(DataContext, liquidacionesviajes)
        ' Storing the id makes the next EstableceDCPrincipal load this record as existing.
        _idLiquidacionViajes = r.idLiquidacionesViajes
    End Sub

    Private Sub tvDestinos_InitNewRow(sender As Object, e As InitNewRowEventArgs) Handles tvDestinos.InitNewRow
        ' New destination rows start with Concepto as an empty string instead of no value.
        gcDestinos.SetCellValue(e.RowHandle, "Concepto", "")
    End Sub

    Private Sub CalculaTotal()
        ' Example: a diet of 50, mileage of 20 and other costs of 10 give a TotalJustificado of
        ' 80.
        ra.TotalJustificado = ra.ImporteDieta + ra.GastosKilometros + ra.OtrosGastos
    End Sub
    Private Sub ucLiquidacionViajes_CampoActualizado(sender As Object, e As System.Windows.Data.DataTransferEventArgs) Handles Me.CampoActualizado
        Try
            ' The member access is late-bound, so a sender without parent.propiedadests throws and
            ' falls into the Catch below.
            Dim propiedadts As PropiedadesTS = sender.parent.propiedadests
            If propiedadts IsNot Nothing Then
                Select Case propiedadts.NombreCampo
                    ' Changes to any of these four fields trigger a recalculation of the total.
                    Case "ImporteDieta", "GastosKilometros", "OtrosGastos", "Anticipo"
                        CalculaTotal()

                End Select
            End If
        Catch ex As Exception
            ' The error is logged and shown to the user, then swallowed so the edit event does not
            ' propagate it.
            FuncionesDinamicas.ErrorNoControladoAp(Me, ex)
            DevExpress.Xpf.Core.DXMessageBox.Show(ex.Message, "Error")
        End Try
    End Sub
End Class
