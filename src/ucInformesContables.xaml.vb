' Shows the accounting reports as a grid screen inside the host application container and lets the
' user open, create or copy them. ObtieneBD creates the data context that the grid load, the
' permission lookup and the copy action all read through the shared field. Creating and opening
' reports both open the ucInformeContables detail screen. The single copy action duplicates the
' selected report with its attached file and its cell mappings under a free description and code,
' saves them, and reloads the grid.
Imports tsWPF
Imports DevExpress.Xpf
Imports DevExpress.Xpf.Core
Imports DevExpress.Xpf.Grid
Imports DevExpress.Xpf.Bars

Public Class ucInformesContables
    Inherits tsUserControl
    ''' <summary>
    ''' Shared context that is assigned only in ObtieneBD, so loading the grid, reading permissions
    ''' and copying all depend on ObtieneBD having run first.
    ''' </summary>
    Private bd As bdGestionSeltefen.gestionseltefenEntities
    Public Sub New()
        ' Llamada necesaria para el diseñador.
        InitializeComponent()

        ' Agregue cualquier inicialización después de la llamada a InitializeComponent().
    End Sub
    Public Overrides Sub Cargado()
        ' Hides the host container's status item while this list is shown.
        ContenedorAplicacion.siEstado.IsVisible = False
    End Sub

    Public Overrides Function EstableceDCPrincipal(Optional Background As Boolean = False, Optional FuerzaNuevo As Boolean = False, Optional Refrescar As Boolean = False) As Comun.EstadosAplicacion
        ' Loads every report row into a list and binds it to the grid, replacing the previous
        ' source.
        gc.ItemsSource = bd.informescontables.ToList
        Return Comun.EstadosAplicacion.Listado
    End Function
    Public Overrides Sub EstableceDataContextSecundarios(Optional Background As Boolean = False)
        ' Fills the host's action combo; id 1 is the case handled in
        ' ucInformesContables_EjecutarAccion, and the first entry is preselected.
        Dim lac As New List(Of Accion)
        lac.Add(New Accion With {.idAccion = 1, .Descripcion = "COPIA INFORME"})
        ContenedorAplicacion.cbAcciones.ItemsSource = lac
        If lac.Count > 0 Then
            ContenedorAplicacion.beAcciones.EditValue = lac.First.idAccion
        End If
    End Sub

    Public Overrides Sub EstableceTitulo()
        docpanel.Caption = "Informes Contables"
    End Sub

    Public Overrides ReadOnly Property idRegistroAplicacionActual() As String
        Get
            Return "informescontables"
        End Get
    End Property
    Public Overrides ReadOnly Property NombreTablaBase() As String
        Get
            Return "informescontables"
        End Get
    End Property
    Public Overrides ReadOnly Property DescripcionRegistro() As String
        Get
            Return "Informes Contables"
        End Get
    End Property


    Public Overrides Function ObtieneBD() As Object
        bd = bdGestionSeltefen.gestionseltefenEntities.NuevoContexto(False, False, True, Nothing, True, Nothing)
        Return bd
    End Function

    Public Overrides Function ObtienePermisos() As Permisos
        ' Rights come from the "AP.CONTABILIDAD" entry for the current user, and deleting is then
        ' switched off whatever those rights allow.
        Dim p = bdGestionSeltefen.Utilidades.ObtienePermisos(bd, "AP.CONTABILIDAD", bdGestionSeltefen.Utilidades.dsc.idUsuario)
        p.Eliminar = False
        Return p
    End Function

    Private Sub Nuevo() Handles MyBase.BotonNuevoPulsado
        ' Passing Nothing opens the detail screen empty for a new report, while ap_Enlazar passes
        ' the selected report's id.
        FuncionesDinamicas.AbrirAp(New ucInformeContables(Nothing), "")
    End Sub
    Private Sub ap_Enlazar(Celda As EditGridCellData, Defecto As Boolean) Handles MyBase.Enlazar
        Dim id As Integer = CType(gc.CurrentItem, bdGestionSeltefen.informescontables).idInforme
        FuncionesDinamicas.AbrirAp(New ucInformeContables(id), "")
    End Sub

    Private Sub ucInformesContables_EjecutarAccion(sender As Object, e As ItemClickEventArgs, idAccion As Integer) Handles MyBase.EjecutarAccion
        Select Case idAccion
            Case 1
                Dim i = CType(gc.CurrentItem, bdGestionSeltefen.informescontables)
                If i IsNot Nothing Then
                    Dim s As String = ""
                    Dim cod As String = ""
                    Dim ind As Integer = 0
                    ' Searches for unused names: for Descripcion "Balance" and Codigo "B1" it
                    ' tries "COPIA Balance"/"B1.COP", then "COPIA 1 Balance"/"B1.COP1", and so on,
                    ' until no row matches either the description or the code.
                    Do
                        If ind = 0 Then
                            s = "COPIA " & i.Descripcion
                            cod = i.Codigo & ".COP"
                        Else
                            s = "COPIA " & ind.ToString & " " & i.Descripcion
                            cod = i.Codigo & ".COP" & ind.ToString
                        End If
                        ind = ind + 1
                    Loop While bd.informescontables.Any(Function(x) x.Descripcion = s Or x.Codigo = cod)
                    Dim copia As New bdGestionSeltefen.informescontables
                    ' The attached file row is duplicated field by field, including its content,
                    ' so the copy gets a row of its own instead of pointing at the original's.
                    Dim copiafichero As New bdGestionSeltefen.ficheros
                    With copiafichero
                        .Descripcion = i.ficheros.Descripcion
                        .Fecha = i.ficheros.Fecha
                        .idAplicacion = i.ficheros.idAplicacion
                        .idTipo = i.ficheros.idTipo
                        .Observaciones = i.ficheros.Observaciones
                        .Fichero = i.ficheros.Fichero
                        .NombreFichero = i.ficheros.NombreFichero
                    End With
                    With copia
                        .Codigo = cod
                        .Descripcion = s
                        .ficheros = copiafichero
                    End With
                    ' Each cell mapping is copied without its key or parent link; adding it to the
                    ' copy's collection attaches it to the new report.
                    For Each c In i.celdasinformescontables
                        Dim nc As New bdGestionSeltefen.celdasinformescontables
                        With nc
                            .Columna = c.Columna
                            .Fila = c.Fila
                            .Hoja = c.Hoja
                            .NombreCampo = c.NombreCampo
                            .Observaciones = c.Observaciones
                        End With
                        copia.celdasinformescontables.Add(nc)
                    Next
                    ' Adding the report also adds its new file and cells, so SaveChanges writes
                    ' them together; RefrescaUC then reloads the grid so the copy appears.
                    bd.informescontables.AddObject(copia)
                    bd.SaveChanges()
                    RefrescaUC(False, False)
                Else
                    ' Shown when no grid row is current.
                    DXMessageBox.Show("Seleccione el informe a copiar primero", "Atención")
                End If
        End Select
    End Sub

End Class
