Imports System.Windows
Imports bdGestionSeltefen
Imports DevExpress.Mvvm
Imports tsWPF
''' <summary>
''' Shows the processes from the database and runs the selected one. EstableceDCPrincipal fills the
''' grid with the processes the user may consult, ordered by their enumeration's Orden and then by
''' their own Orden. btEjecutar_Click runs a process in one of two ways: it invokes a static method
''' found by reflection from tags in Accion, or, when Accion is empty, it compiles the process's
''' stored VB source in memory and runs it. The bd field is assigned only by ObtieneBD, so the grid
''' load and both permission lookups depend on that call having run first.
''' </summary>
Public Class ucProcesos
    Inherits tsWPF.tsUserControl
    Private bd As gestionseltefenEntities

#Region "Configuración formulario"
    Public Overrides Sub Cargado()
        ' The container's New button opens the editor with no record id, which means a new
        ' process.
        AddHandler CType(ContenedorAplicacion.btNuevo, DevExpress.Xpf.Bars.BarItem).ItemClick, AddressOf Nuevo
        Me.HabilitarRefresco = False
    End Sub

    Public Overrides Function EstableceDCPrincipal(Optional Background As Boolean = False, Optional FuerzaNuevo As Boolean = False, Optional Refrescar As Boolean = False) As Comun.EstadosAplicacion
        Try
            With gcProcesos
                Dim procesosBd = bd.procesos.OrderBy(Function(x) x.enumeraciones.Orden).ThenBy(Function(x) x.Orden).ToList
                ' The permission filter runs in memory, after the full sorted list has been
                ' materialized.
                .ItemsSource = procesosBd.Where(Function(x) x.Permiso.Consultar).ToList
            End With
            Return Comun.EstadosAplicacion.UsuarioPuedeTrabajar

        Catch ex As Exception
            FuncionesDinamicas.ErrorNoControladoAp(Me, ex)
            If DevExpress.Xpf.Core.DXSplashScreen.IsActive Then DevExpress.Xpf.Core.DXSplashScreen.Close()
            DevExpress.Xpf.Core.DXMessageBox.Show(ex.Message, "Error")
            Exit Function
        End Try
    End Function

    ''' <summary>
    ''' Estable los dataContext secundarios
    ''' </summary>
    ''' <param name="Background">ejecutar en segundo plano (no implementado en este caso)</param>
    Public Overrides Sub EstableceDataContextSecundarios(Optional Background As Boolean = False)

    End Sub

    Public Overrides Sub EstableceTitulo()
        docpanel.Caption = "Procesos"
    End Sub
#End Region

    Public Overrides ReadOnly Property idRegistroAplicacionActual As String
        Get
            Return "Procesos"
        End Get
    End Property

    Public Overrides ReadOnly Property NombreTablaBase As String
        Get
            Return "PROCESOS"
        End Get
    End Property

    Public Overrides ReadOnly Property DescripcionRegistro As String
        Get
            Return "Procesos"
        End Get
    End Property

    Public Overrides Function ObtieneBD() As Object
        ' Each call creates a fresh context and replaces the one held in bd.
        bd = bdGestionSeltefen.gestionseltefenEntities.NuevoContexto(False, False, True, Nothing, True, Nothing)
        Return bd
    End Function

    Public Overrides Function ObtienePermisos() As tsWPF.Permisos
        Return Utilidades.ObtienePermisos(bd, "AP.PROCESOS", Utilidades.dsc.idUsuario)
    End Function

    Private Sub btEjecutar_Click(sende As Object, e As RoutedEventArgs)
        Try
            ' The host window is passed as the first argument, or the second after PAR, to process
            ' methods that take parameters.
            Dim d As dxwInicio = Window.GetWindow(Me)
            Dim Proceso = CType(gcProcesos.CurrentItem, procesos)
            ' A non-empty Accion means the process is run by reflection. If Accion has no CLASE
            ' value, nothing is run.
            If Proceso.Accion <> "" Then
                Dim clase = tsl5.Utilidades.Ttagi(Proceso.Accion, "CLASE")
                If clase <> "" Then
                    Dim ens = tsl5.Utilidades.Ttagi(Proceso.Accion, "ENS")
                    Dim t As Type
                    Dim host As AppDomain = Nothing
                    ' With an ENS path, the assembly file's bytes are loaded into a separate
                    ' AppDomain. Without one, the class is looked up with FindType.
                    If ens <> "" Then

                        host = AppDomain.CreateDomain("prueba2")

                        Dim ensamblado As Byte() = IO.File.ReadAllBytes(ens)

                        t = host.Load(ensamblado).GetType(clase, False, True)

                        'Para probar...
                        'para descargar el dll depués de usar reflection en el método load.
                    Else
                        t = tsl5.Utilidades.FindType(clase)
                    End If

                    Dim sub_ = tsl5.Utilidades.Ttagi(Proceso.Accion, "SUB")
                    Dim pars = tsl5.Utilidades.Ttagi(Proceso.Accion, "PAR")
                    Try
                        ' The method is always invoked as static. With no parameters it gets no
                        ' arguments. Otherwise it gets the five values window, dcfg, dcn, dsc and
                        ' Accion, with the PAR text added in front as a sixth when PAR is present.
                        If t.GetMethod(sub_).GetParameters.Count = 0 Then
                            t.GetMethod(sub_).Invoke(Nothing, Nothing)
                        Else
                            If pars = "" Then
                                t.GetMethod(sub_).Invoke(Nothing, {d, Comun.dcfg, Comun.dcn, Utilidades.dsc, Proceso.Accion})
                            Else
                                t.GetMethod(sub_).Invoke(Nothing, {pars, d, Comun.dcfg, Comun.dcn, Utilidades.dsc, Proceso.Accion})
                            End If
                        End If
                    Finally
                        ' The separate domain is unloaded after the call, whether the invoke
                        ' succeeds or throws.
                        If host IsNot Nothing Then AppDomain.Unload(host)
                    End Try
                End If

            Else
                Dim ep As VBCodeProvider
                ep = New VBCodeProvider
                Dim compiler As CodeDom.Compiler.CodeDomProvider = ep
                Dim param As CodeDom.Compiler.CompilerParameters = New CodeDom.Compiler.CompilerParameters
                param.GenerateInMemory = True
                Dim referencingAssembly = System.Reflection.Assembly.GetExecutingAssembly()
                ' Every non-dynamic assembly already loaded is referenced by file location, so the
                ' stored source can use the same types as the application. Dynamic assemblies have
                ' no location.
                param.ReferencedAssemblies.AddRange((From x As Reflection.Assembly In AppDomain.CurrentDomain.GetAssemblies Where Not x.IsDynamic Select x.Location).ToArray)
                ' The source is stored as UTF-8 bytes in the process's linked file record.
                Dim fichero = System.Text.Encoding.UTF8.GetString(Proceso.ficheros.Fichero)
                Dim results As CodeDom.Compiler.CompilerResults = compiler.CompileAssemblyFromSource(param, fichero)

                Dim errores = ""
                ' All compiler messages are joined with " --- " into one exception, which the
                ' outer Catch reports.
                If results.Errors.Count > 0 Then
                    For Each k As CodeDom.Compiler.CompilerError In results.Errors
                        errores &= k.ErrorText.ToString & " --- "
                    Next
                    Throw New Exception(errores)
                End If

                Dim a As System.Reflection.Assembly
                a = results.CompiledAssembly

                ' The compiled source must declare a type RutinasJalberen with a shared,
                ' parameterless Ejecutar method.
                Dim t = a.GetType("RutinasJalberen")
                t.GetMethod("Ejecutar").Invoke(Nothing, Nothing)
            End If
        Catch ex As Exception
            FuncionesDinamicas.ErrorNoControladoAp(Me, ex)
            DevExpress.Xpf.Core.DXMessageBox.Show(ex.Message, "Error")
            Exit Sub
        End Try
    End Sub

    Private Sub Nuevo(sender As Object, e As DevExpress.Xpf.Bars.ItemClickEventArgs)
        FuncionesDinamicas.AbrirAp(New ucProceso(Nothing), "")
    End Sub

    Private Sub ap_Enlazar(Celda As DevExpress.Xpf.Grid.EditGridCellData, Defecto As Boolean) Handles Me.Enlazar
        ' Users with modify rights on AP.ADMINISTRADOR open the current process in the editor.
        ' Everyone else runs it, exactly as the Ejecutar button does.
        Dim permisosModificacionAdministrador As tsWPF.Permisos = Utilidades.ObtienePermisos(bd, "AP.ADMINISTRADOR", Utilidades.dsc.idUsuario)

        If permisosModificacionAdministrador.Modificar Then
            Dim idRegistro = CType(gcProcesos.CurrentItem, procesos).idProceso
            FuncionesDinamicas.AbrirAp(New ucProceso(idRegistro), "")
        Else
            btEjecutar_Click(Nothing, Nothing)
        End If

    End Sub
End Class
