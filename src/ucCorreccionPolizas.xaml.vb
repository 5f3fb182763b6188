' Lets the user list policy rows that are still open, were registered within a date range, and
' have either agent code "3" or branch code "9999", then correct their agent and branch in a grid
' and write the changes back. ObtieneBD creates the shared context that Cargado,
' EstableceDCPrincipal, ObtienePermisos and ObtienePolizas query. Search results are loaded
' without change tracking. Each edited cell flags its row through LibreDoble_TMP_1. AntesGuardar
' copies the flagged rows into the polizassg table through a second context and then cancels the
' container's own save.
Imports DevExpress.Xpf.Bars
Imports DevExpress.Xpf.Core
Imports DevExpress.Xpf.Docking
Imports DevExpress.Xpf.Editors
Imports DevExpress.Xpf.Grid
Imports tsWPF

Public Class ucCorreccionPolizas

    ''' <summary>
    ''' Assigned only in ObtieneBD, so that call must happen before any member here reads it,
    ''' otherwise it is Nothing.
    ''' </summary>
    Dim bd As bdGestionSeltefen.gestionseltefenEntities

    ''' <summary>
    ''' Resolved once in Cargado from the agent code "3" and branch code "9999".
    ''' </summary>
    Dim idAg3 As Integer, idRamo9999 As Integer

    Public Sub New()
        ' Llamada necesaria para el diseñador.
        InitializeComponent()

    End Sub

    Public Overrides ReadOnly Property idRegistroAplicacionActual As String
        Get
            Return "CorreccionPolizas"
        End Get
    End Property

    Public Overrides ReadOnly Property DescripcionRegistro As String
        Get
            Return "Pólizas"
        End Get
    End Property

    Public Overrides ReadOnly Property NombreTablaBase As String
        Get
            Return "polizassg"
        End Get
    End Property

    Public Overrides Sub EstableceDataContextSecundarios(Optional Background As Boolean = False)

    End Sub

    Public Overrides Sub EstableceTitulo()
        docpanel.Caption = "Corrección Pólizas S.G."

    End Sub


    Public Overrides Sub Cargado()
        ContenedorAplicacion.siEstado.IsVisible = False
        ContenedorAplicacion.btNuevo.IsVisible = False
        ContenedorAplicacion.btGuardar.IsVisible = True

        ' The default search window is the year ending today, for example from 5 May of last year
        ' to 5 May of this year.
        teFechaInicio.EditValue = Today.AddYears(-1)
        teFechaFin.EditValue = Today

        ' First throws if no agent with code "3" or no branch with code "9999" exists.
        idAg3 = bd.agentes.First(Function(x) x.Codigo = "3").idAgente
        idRamo9999 = bd.ramos.First(Function(x) x.Codigo = "9999").idRamo

    End Sub

    Private Sub ucCorreccionPolizas_Enlazar(Celda As EditGridCellData, Defecto As Boolean) Handles Me.Enlazar

        ' Opens only the first selected row; with no selection the index access fails.
        Dim idPoliza As Integer = gc.SelectedItems(0).idPoliza

        Dim uc As New ucPolizaSG(idPoliza, Nothing, Nothing)
        FuncionesDinamicas.AbrirAp(uc, "")

    End Sub

    Public Overrides Function EstableceDCPrincipal(Optional Background As Boolean = False, Optional FuerzaNuevo As Boolean = False, Optional Refrescar As Boolean = False) As Comun.EstadosAplicacion
        Try

            cbRamo.ItemsSource = bd.ramos.OrderBy(Function(x) x.Descripcion).ToList
            cbAgente.ItemsSource = bd.agentes.OrderBy(Function(x) x.Nombre).ToList


            ' The action list is always empty, so the If below never selects a default action.
            Dim acciones As List(Of Accion) = New List(Of Accion)
            ContenedorAplicacion.cbAcciones.ItemsSource = acciones
            If acciones.Count > 0 Then ContenedorAplicacion.beAcciones.EditValue = acciones.First.idAccion

            Return Comun.EstadosAplicacion.Normal
        Catch ex As Exception
            FuncionesDinamicas.ErrorNoControladoAp(Me, ex)
            DXMessageBox.Show(ex.Message, "Error")
        End Try
    End Function


    Public Overrides Function ObtieneBD() As Object
        bd = bdGestionSeltefen.gestionseltefenEntities.NuevoContexto(False, False, True, Nothing, True, Nothing)
        Return bd
    End Function

    Public Overrides Function ObtienePermisos() As Permisos
        Dim permisosApp As Permisos = bdGestionSeltefen.Utilidades.ObtienePermisos(bd, "AP.SEG-GENERALES",
                    bdGestionSeltefen.Utilidades.dsc.idUsuario)

        ' Permissions come from the "AP.SEG-GENERALES" entry, but deleting and creating records
        ' are always disabled because this screen only corrects existing rows.
        permisosApp.Eliminar = False
        permisosApp.Nuevos = False
        Return permisosApp
    End Function


    Private Sub BtBuscar_Click(sender As Object, e As Windows.RoutedEventArgs)
        ObtienePolizas()
    End Sub

    Sub ObtienePolizas()
        Try
            ' Reuses a splash screen that is already showing instead of opening a second one.
            If Not DXSplashScreen.IsActive Then
                DXSplashScreen.Show(Of SplashScreenJalberen)()
            End If
            DXSplashScreen.SetState("Obteniendo Pólizas ...")

            Dim fi As Date = CDate(teFechaInicio.EditValue)
            Dim ff As Date = CDate(teFechaFin.EditValue)

            ' Moves the end date one day forward so the "<" comparison below includes the whole
            ' final day: an end date of 10 March keeps rows dated 10 March at 23:59.
            ff = ff.AddDays(1)

            Dim idAg3 As Integer = bd.agentes.First(Function(x) x.Codigo = "3").idAgente
            Dim idRamo9999 As Integer = bd.ramos.First(Function(x) x.Codigo = "9999").idRamo

            ' AsNoTracking keeps grid edits out of bd, so saving works only through the flag and
            ' the separate context used in AntesGuardar.
            Dim lista As List(Of bdGestionSeltefen.vf_polizasextendidas) =
                bd.vf_polizasextendidas.
            Where(Function(x) x.FechaAlta >= fi AndAlso
                  x.FechaAlta < ff AndAlso
                  x.FechaBaja = Nothing AndAlso
                  (x.idAgente = idAg3 OrElse
                  x.idRamo = idRamo9999)).OrderBy(Function(x) x.Tomador).AsNoTracking.ToList

            gc.ItemsSource = lista

        Catch ex As Exception
            If DXSplashScreen.IsActive Then
                DXSplashScreen.Close()
            End If
            FuncionesDinamicas.ErrorNoControladoAp(Me, ex)
            DXMessageBox.Show(ex.Message & Chr(13) & Chr(10) &
                ex.StackTrace, "Error")
        Finally
            ' The catch block may already have closed the splash, so this is guarded with
            ' IsActive.
            If DXSplashScreen.IsActive Then
                DXSplashScreen.Close()
            End If
        End Try
    End Sub


    Private Sub ucCorreccionPolizas_EjecutarAccion(sender As Object, e As ItemClickEventArgs, ByVal idAccion As Integer) Handles Me.EjecutarAccion

    End Sub

    Private Sub ucCorreccionPolizas_AntesGuardar(ByVal sender As System.Object, ByVal e As DevExpress.Xpf.Bars.ItemClickEventArgs,
                                 ByRef Cancelar As Boolean, ByRef MensajesError As System.Collections.Hashtable,
                                 ByVal EliminacionManual As Integer) Handles Me.AntesGuardar

        ' Is Nothing until a search has been run, and in that case the save is simply cancelled.
        Dim lista As List(Of bdGestionSeltefen.vf_polizasextendidas) = gc.ItemsSource
        If lista Is Nothing Then
            Cancelar = True
            Exit Sub
        End If

        Dim listaFiltrada As List(Of bdGestionSeltefen.vf_polizasextendidas) = lista.Where(Function(x) x.LibreDoble_TMP_1 = 1).ToList

        ' A fresh context loads each base row by idPoliza, copies the edited agent and branch, and
        ' saves that row on its own. A row's flag is cleared only after its save succeeds, so if a
        ' save throws, the remaining rows stay flagged.
        Using bdC As bdGestionSeltefen.gestionseltefenEntities = bdGestionSeltefen.gestionseltefenEntities.NuevoContexto

        For Each poliza As bdGestionSeltefen.vf_polizasextendidas In listaFiltrada
            Dim polizaNativa As bdGestionSeltefen.polizassg = bdC.polizassg.First(Function(x) x.idPoliza = poliza.idPoliza)

            polizaNativa.idAgente = poliza.idAgente
            polizaNativa.idRamo = poliza.idRamo

            bdC.SaveChanges()

            poliza.LibreDoble_TMP_1 = 0

        Next
        End Using

        ' Always cancels so the container does not run its own save after this manual one.
        Cancelar = True

    End Sub

    Private Sub tvPolizas_CellValueChanged(sender As Object, e As CellValueChangedEventArgs) Handles tvPolizas.CellValueChanged

        Dim poliza As bdGestionSeltefen.vf_polizasextendidas = gc.CurrentItem
        ' Any cell edit marks the current row as changed, and AntesGuardar saves only rows marked
        ' this way.
        poliza.LibreDoble_TMP_1 = 1

    End Sub


End Class
