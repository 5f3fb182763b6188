''' <summary>
''' Lists accounting accounts in a grid, filtered by search text, one or more fiscal years and an
''' account level, and offers report actions over the selected rows. ObtieneBD creates the data
''' context and keeps it in the bd field, which the permission check, the filter setup, the search
''' and the actions all read. EstableceDCPrincipal fills the year and level combos. The search
''' button then reads those combos and the text box in ObtienecuentasAsync, which calls
''' ObtieneCuentas to query the view and binds the result to the grid and DataContext. Actions 1 and
''' 2 reload the selected rows as full account entities and print them with the same template, while
''' action 3 opens a separate entries screen.
''' </summary>
Public Class ucCuentas
    Inherits tsWPF.tsUserControl

#Region "Campos"

    Private bd As bdGestionSeltefen.gestionseltefenEntities
    Private EjerContables As List(Of bdGestionSeltefen.ejercicioscontables)

#End Region

#Region "Propiedades"

    Public Overrides ReadOnly Property idRegistroAplicacionActual As String
        Get
            Return "CuentasContables"
        End Get
    End Property

    Public Overrides ReadOnly Property DescripcionRegistro As String
        Get
            Return "Cuentas"
        End Get
    End Property

    Public Overrides ReadOnly Property NombreTablaBase As String
        Get
            Return "cuentas"
        End Get
    End Property

#End Region

#Region "Métodos Heredados"

    Public Overrides Sub EstableceDataContextSecundarios(Optional ByVal Background As Boolean = False)

        'Acciones
        If ContenedorAplicacion.cbAcciones.ItemsSource Is Nothing Then
            Dim ListadoAcciones As New List(Of tsWPF.Accion)
            ListadoAcciones.Add(New tsWPF.Accion With {.idAccion = 1, .Descripcion = "LISTADO DIARIO CUENTAS SELECCIONADAS"})
            ListadoAcciones.Add(New tsWPF.Accion With {.idAccion = 2, .Descripcion = "LISTADO DIARIO CUENTAS SELECCIONADAS (ANTES CIERRE)"})
            ListadoAcciones.Add(New tsWPF.Accion With {.idAccion = 3, .Descripcion = "EXTRACTO DE CUENTAS (MAYOR)"})

            ContenedorAplicacion.cbAcciones.ItemsSource = ListadoAcciones
            ContenedorAplicacion.beAcciones.EditValue = ListadoAcciones.First.idAccion
        End If

    End Sub

    Public Overrides Sub EstableceTitulo()
        docpanel.Caption = "Cuentas"
    End Sub

    Overrides Sub Cargado()
        ' Registers gc as the grid the base control uses for selection, which is where the Enlazar
        ' and action handlers read selected rows from.
        Me.GridSeleccion = gc
    End Sub

    Public Overrides Function EstableceDCPrincipal(Optional Background As Boolean = False, Optional FuerzaNuevo As Boolean = False, Optional Refrescar As Boolean = False) As tsWPF.Comun.EstadosAplicacion

        ' Years come newest first by FechaInicio, so the most recent fiscal year heads the
        ' dropdown.
        Dim EjerContables = (From x In bd.ejercicioscontables Order By x.FechaInicio Descending).ToList
        Me.cbEjercicios.ItemsSource = EjerContables
        ' Preselects every year that has no FechaCierre, so a first search covers all open years;
        ' if all are closed, the selection starts empty.
        Me.cbEjercicios.EditValue = (From x In EjerContables Where Not x.FechaCierre.HasValue Select x.idEjercicio).ToList
        Me.cbNivel.ItemsSource = bdGestionSeltefen.cuentas.ListadoGruposCuentas()
        ' The level defaults to LongitudCuentaFinal, so the initial search lists accounts at that
        ' level rather than a grouping level.
        Me.cbNivel.EditValue = bdGestionSeltefen.cuentas.LongitudCuentaFinal
        Return tsWPF.Comun.EstadosAplicacion.Normal

    End Function

    Public Overrides Function ObtieneBD() As Object
        ' The context is stored in bd as well as returned; EstableceDCPrincipal, ObtienePermisos
        ' and the action handlers dereference bd, so this must run before them.
        bd = bdGestionSeltefen.gestionseltefenEntities.NuevoContexto(False, False, True, Nothing, True, Nothing)
        Return bd
    End Function

    Public Overrides Function ObtienePermisos() As tsWPF.Permisos
        Dim p = bdGestionSeltefen.Utilidades.ObtienePermisos(bd, "AP.CONTABILIDAD", bdGestionSeltefen.Utilidades.dsc.idUsuario)
        ' Whatever the stored permissions say, deleting is turned off for this list.
        p.Eliminar = False
        Return p
    End Function


#End Region

#Region "Métodos Propios"

    Public Sub New()

        ' Llamada necesaria para el Diseñador.
        InitializeComponent()

        ' Agregue cualquier inicialización después de la llamada a InitializeComponent().

    End Sub

    ''' <summary>
    ''' Runs the filtered query against the vf_cuentas view and either returns its rows or throws,
    ''' because the loop has no normal exit.
    ''' </summary>
    Public Function ObtieneCuentas(BackGround As Boolean, TextoBusqueda As String, Ejercicios() As Integer, Nivel As Integer) As List(Of bdGestionSeltefen.vf_cuentas)
        Dim i As Integer = 0
        ' In background mode a failure is retried: i goes 0→1→2→3→4 over four failed attempts, and
        ' the fourth failure (i = 4) is rethrown, so at most four tries are made.
        Do While i <= 3
            Try
                Dim Where = ""
                ' An empty search text leaves Where as "", so only the year and level filters
                ' apply; otherwise Denominacion and Mote are searched loosely and NumeroCuenta
                ' exactly, combined with "and".
                If TextoBusqueda <> "" Then
                    Dim Campos() As String = {"Denominacion", "Mote"}
                    Dim CamposExactos() As String = {"NumeroCuenta"}
                    Where = tsWPF.Utilidades.Varias.GeneraExpresionBusqueda(TextoBusqueda, Nothing, Campos, Nothing, CamposExactos, "and")
                End If
                Return bdGestionSeltefen.vf_cuentas.Obtiene_vf_cuentas(bd, Ejercicios, Nivel, Where)
            Catch ex As Exception
                If Not BackGround Then
                    ' In foreground mode the first error is rethrown at once, wrapped with the
                    ' same message and the original as inner exception.
                    Throw New Exception(ex.Message, ex)
                Else
                    i += 1
                    If i > 3 Then
                        Throw New Exception(ex.Message, ex)
                    End If
                End If
            End Try
        Loop

    End Function

    Public Async Sub ObtienecuentasAsync(bd As bdGestionSeltefen.gestionseltefenEntities, Background As Boolean)
        Try
            Dim Cuentas As New List(Of bdGestionSeltefen.vf_cuentas)
            Dim Ejercicios As New List(Of Integer)
            Dim TextoBusqueda As String = teBusqueda.Text.Trim
            If cbEjercicios.EditValue IsNot Nothing Then
                ' A multi-select combo can return its selection as List(Of Object); each item is
                ' converted with CInt so the query receives plain integers. With no selection,
                ' Ejercicios stays an empty list.
                If cbEjercicios.EditValue.GetType Is GetType(List(Of Object)) Then
                    Dim ListaEjercicios As List(Of Object) = CType(cbEjercicios.EditValue, List(Of Object))
                    For Each Ejercicio As Object In ListaEjercicios
                        Ejercicios.Add(CInt(Ejercicio))
                    Next
                Else
                    Ejercicios = TryCast(cbEjercicios.EditValue, List(Of Integer))
                End If
            End If
            ' CInt turns a Nothing level into 0.
            Dim Nivel As Integer = CInt(cbNivel.EditValue)

            ' Background runs the query on a thread pool task while the container is disabled to
            ' block input; foreground runs it on the UI thread behind a splash screen instead.
            If Background Then
                ContenedorAplicacion.IsEnabled = False
                ' The lambda assigns the captured Cuentas variable, so the result is available
                ' after the Await resumes on the UI thread.
                Await Task.Run(Sub() Cuentas = ObtieneCuentas(Background, TextoBusqueda, Ejercicios.ToArray, Nivel))
            Else
                If Not DevExpress.Xpf.Core.DXSplashScreen.IsActive Then
                    DevExpress.Xpf.Core.DXSplashScreen.Show(Of tsWPF.SplashScreenJalberen)(, , )
                End If
                DevExpress.Xpf.Core.DXSplashScreen.SetState("Buscando cuentas ...")
                Cuentas = ObtieneCuentas(Background, TextoBusqueda, Ejercicios.ToArray, Nivel)
            End If

            ' The same list feeds both the grid and the control's DataContext.
            gc.ItemsSource = Cuentas
            Me.DataContext = Cuentas
        Catch ex As Exception
            If DevExpress.Xpf.Core.DXSplashScreen.IsActive Then DevExpress.Xpf.Core.DXSplashScreen.Close()
            DevExpress.Xpf.Core.DXMessageBox.Show(ex.Message, "Error")
        Finally
            ' Runs on success and on failure, so the container is always re-enabled and any splash
            ' left open is closed.
            ContenedorAplicacion.IsEnabled = True
            If DevExpress.Xpf.Core.DXSplashScreen.IsActive Then DevExpress.Xpf.Core.DXSplashScreen.Close()
        End Try
    End Sub

    Private Sub Nuevo() Handles Me.BotonNuevoPulsado
        ' Nothing as the id opens the detail screen for a new account.
        FuncionesDinamicas.AbrirAp(New ucCuenta(Nothing), "")
    End Sub

    Private Sub ApLineas_Enlazar(Celda As DevExpress.Xpf.Grid.EditGridCellData, Defecto As Boolean) Handles Me.Enlazar
        ' Only the first selected row is opened, even when several are selected.
        Dim idCuenta As Integer = CType(gc.SelectedItems(0), bdGestionSeltefen.vf_cuentas).idCuenta
        Dim ucCuentaAbierta As New ucCuenta(idCuenta)
        FuncionesDinamicas.AbrirAp(ucCuentaAbierta, "")
    End Sub

    Private Sub BtBuscar_Click(sender As Object, e As System.Windows.RoutedEventArgs)
        ' The search button always uses the foreground path, with the splash screen and no
        ' retries.
        Call ObtienecuentasAsync(bd, False)
    End Sub

    Private Sub CbNivelBA_EditValueChanged(sender As Object, e As DevExpress.Xpf.Editors.EditValueChangedEventArgs)

    End Sub

    Private Sub ApLineas_EjecutarAccion(sender As Object, e As DevExpress.Xpf.Bars.ItemClickEventArgs, idAccion As Integer) Handles Me.EjecutarAccion
        Try
            Select Case idAccion
                Case 1 'Listado Informe 
                    ' Action 1 works on the rows selected in gc; with none selected it only shows
                    ' a warning.
                    Dim cuentasSeleccionadas = gc.ElementosSeleccionados.Cast(Of bdGestionSeltefen.vf_cuentas).ToList
                    If cuentasSeleccionadas.Count = 0 Then
                        DevExpress.Xpf.Core.DXMessageBox.Show("Antes debe seleccionar las cuentas para el listado.", "Atención")
                    Else
                        If Not DevExpress.Xpf.Core.DXSplashScreen.IsActive Then
                            DevExpress.Xpf.Core.DXSplashScreen.Show(Of tsWPF.SplashScreenJalberen)(, , )
                        End If
                        DevExpress.Xpf.Core.DXSplashScreen.SetState("Buscando cuentas ...")
                        Dim LstCuentas As New List(Of bdGestionSeltefen.cuentas)
                        For Each c In cuentasSeleccionadas
                            ' Each view row is reloaded as a full cuentas entity from the same
                            ' context; First throws if the id no longer exists, which the outer
                            ' Catch reports.
                            Dim cuenta = bd.cuentas.First(Function(x) x.idCuenta = c.idCuenta)
                            cuenta.RellenaApuntesTemporales(True) 'Para que vaya un poco más rápido, los temporales para el informe total NO se cargan.
                            LstCuentas.Add(cuenta)
                        Next

                        ' Both listing actions print with the plantilla whose Codigo is
                        ' "CONTA.DIACUEN"; the splash is closed before the report window opens.
                        Dim idPlantilla = bd.plantillas.First(Function(x) x.Codigo = "CONTA.DIACUEN").idPlantilla
                        DevExpress.Xpf.Core.DXSplashScreen.Close()
                        Informes.MuestraImpresos(bd, idPlantilla, LstCuentas, GrupoDocumentos, tsWPF.Comun.dm.DockController)
                    End If
                ' Same flow as action 1, except RellenaApuntesTemporales receives False instead of
                ' True.
                Case 2 'Listado Informe ANTES CIERE
                    Dim cuentasSeleccionadas = gc.ElementosSeleccionados.Cast(Of bdGestionSeltefen.vf_cuentas).ToList
                    If cuentasSeleccionadas.Count = 0 Then
                        DevExpress.Xpf.Core.DXMessageBox.Show("Antes debe seleccionar las cuentas para el listado.", "Atención")
                    Else
                        If Not DevExpress.Xpf.Core.DXSplashScreen.IsActive Then
                            DevExpress.Xpf.Core.DXSplashScreen.Show(Of tsWPF.SplashScreenJalberen)(, , )
                        End If
                        DevExpress.Xpf.Core.DXSplashScreen.SetState("Buscando cuentas ...")
                        Dim LstCuentas As New List(Of bdGestionSeltefen.cuentas)
                        For Each c In cuentasSeleccionadas
                            Dim cuenta = bd.cuentas.First(Function(x) x.idCuenta = c.idCuenta)
                            cuenta.RellenaApuntesTemporales(False) 'Para que vaya un poco más rápido, los temporales para el informe total NO se cargan.
                            LstCuentas.Add(cuenta)
                        Next
                        Dim idPlantilla = bd.plantillas.First(Function(x) x.Codigo = "CONTA.DIACUEN").idPlantilla
                        DevExpress.Xpf.Core.DXSplashScreen.Close()
                        Informes.MuestraImpresos(bd, idPlantilla, LstCuentas, GrupoDocumentos, tsWPF.Comun.dm.DockController)
                    End If
                Case 3 ' Extracto Cuentas

                    ' The extract screen opens without arguments, so it does not receive the grid
                    ' selection.
                    Dim ucAp As New ucApuntes
                    FuncionesDinamicas.AbrirAp(ucAp, "")

            End Select

        Catch ex As Exception
            ' Any failure closes the splash first so it cannot stay on screen, then hands the
            ' error to ErrorNoControladoAp before showing its message to the user.
            If DevExpress.Xpf.Core.DXSplashScreen.IsActive Then DevExpress.Xpf.Core.DXSplashScreen.Close()
            FuncionesDinamicas.ErrorNoControladoAp(Me, ex)
            DevExpress.Xpf.Core.DXMessageBox.Show(ex.Message, "Error")
        End Try
    End Sub

#End Region

End Class
