' Opens application screens by type name, in tabs or windows, and supplies the shared callbacks
' they receive: Diseño for saving and loading layouts, and the ErrorNoControlado handlers for
' unhandled errors. The opening routines resolve a type with Rutinas.FindType and build it through
' its public parameterless constructor. They then hand it, with those callbacks, to ApLineas,
' ApCabLin or tsUserControl. Layouts are stored as byte arrays in ficherosconfiguracion rows keyed
' by Codigo, idUsuario and Descripcion. A row with no idUsuario is shared, and a row with an empty
' or missing Descripcion is the user's unnamed default. Before filing an exception, the error
' handlers try to attach a screenshot of Comun.dwi.
Imports System.Data.Objects
Imports System.Windows
Imports bdGestionSeltefen
Imports tsWPF


Partial Public Class FuncionesDinamicas
    ''' <summary>
    ''' Read by the AbrirAp(uc) overload, which checks whether the running assembly version starts
    ''' with this value.
    ''' </summary>
    Friend Shared UltimaVersionPrograma As String

    Public Shared Sub Salir(VentanaContenedor As System.Windows.Window, dcfg As tsl5.Datos.DatosConfiguracionCliente, dcn As tsl5.Datos.DatosConexionCliente, dsc As tsl5.Datos.DatosSesionCliente, OtrosParametros As String)
        ' The arguments are not used. Environment.Exit ends the process at once with code 0,
        ' without calling Application.Shutdown.
        Environment.Exit(0)
    End Sub

    ''' <summary>
    ''' Builds the named type through its public parameterless constructor and opens it as an
    ''' ApLineas screen in the container's document group. The type must have such a constructor,
    ''' otherwise GetConstructor yields Nothing and Invoke fails. With no declared return type, the
    ''' instance comes back as Object.
    ''' </summary>
    Public Shared Function AbrirApL(Tipo As String, VentanaContenedor As dxwInicio, dcfg As tsl5.Datos.DatosConfiguracionCliente, dcn As tsl5.Datos.DatosConexionCliente, dsc As tsl5.Datos.DatosSesionCliente, OtrosParametros As String)
        Dim tipo2 = Rutinas.FindType(Tipo)
        Dim newtype = tipo2.GetConstructor({}).Invoke({})
        ApLineas.AbrirUcL(newtype, VentanaContenedor.grupodoc, dcfg, dcn, dsc, OtrosParametros, True, Nothing, AddressOf Diseño, AddressOf ErrorNoControladoApL, Nothing)
        Return newtype
    End Function
    ''' <summary>
    ''' Uses the same reflection step as AbrirApL, but the instance must be a tsUserControl, and it
    ''' opens in Comun.dwi's document group rather than VentanaContenedor's. Any failure, including
    ''' a type that cannot be found or built, is rethrown wrapped with the requested type name.
    ''' </summary>
    Public Shared Function AbrirAplicacion(Tipo As String, VentanaContenedor As dxwInicio, dcfg As tsl5.Datos.DatosConfiguracionCliente, dcn As tsl5.Datos.DatosConexionCliente, dsc As tsl5.Datos.DatosSesionCliente, OtrosParametros As String)
        Try


            Dim tipo2 = Rutinas.FindType(Tipo)
            Dim newtype As tsUserControl = tipo2.GetConstructor({}).Invoke({})
            newtype.AbreAplicacionEnPestaña(Comun.dwi.grupodoc, Nothing, AddressOf Diseño, New tsWPF.tsUserControl.ErrorNoControlado(AddressOf ErrorNoControladoAp), OtrosParametros, Nothing, True)
            Return newtype
        Catch ex As Exception
            Throw New Exception("Error en AbrirAplicacion Tipo:" & Tipo, ex)
        End Try
    End Function

    ''' <summary>
    ''' Only exact ucRecibo or ucPolizaSG instances qualify, because Is compares types and so
    ''' excludes subclasses. For them, the user's SUPERUSUARIO permissions are read from a fresh
    ''' context. The result is True only if Otros is set and the user answers Yes; every other path
    ''' returns False.
    ''' </summary>
    Friend Shared Function EstableceModoSuperUsuario(Aplicacion As tsUserControl) As Boolean
        Dim modoSuperUsuario As Boolean = False

        If Aplicacion.GetType Is GetType(ucRecibo) Or Aplicacion.GetType Is GetType(ucPolizaSG) Then
            Dim bd As gestionseltefenEntities = gestionseltefenEntities.NuevoContexto(False, False, True, Nothing, True, Nothing)
            Dim permisos As tsWPF.Permisos = Utilidades.ObtienePermisos(bd, "SUPERUSUARIO", Utilidades.dsc.idUsuario)
            If permisos.Otros Then
                modoSuperUsuario = DevExpress.Xpf.Core.DXMessageBox.Show("Atención, ¿Desea realizar cambios en modo Super Usuario?", "Atención",
                                            MessageBoxButton.YesNo) = MessageBoxResult.Yes
            End If
        End If
        Return modoSuperUsuario
    End Function

    ''' <summary>
    ''' Delete callback handed to the layout dialog. It uses its own context, so the row is removed
    ''' and saved at once, independent of the context Diseño was given. First throws if the id no
    ''' longer exists.
    ''' </summary>
    Private Shared Sub DelegadoEliminarPlantilla(ByVal idDiseño As Integer)
        Dim bd = gestionseltefenEntities.NuevoContexto(False, False, True)
        bd.ficherosconfiguracion.DeleteObject(bd.ficherosconfiguracion.First(Function(x) x.idFicheroConfiguracion = idDiseño))
        bd.GuardarCambios()
    End Sub
    ''' <summary>
    ''' Uses the same reflection step as AbrirApL and opens the instance through ApCabLin.AbrirUcCL,
    ''' with 0 for NumeroBD and no TagsApARefrescar.
    ''' </summary>
    Public Shared Function AbrirAp(Tipo As String, VentanaContenedor As dxwInicio, dcfg As tsl5.Datos.DatosConfiguracionCliente, dcn As tsl5.Datos.DatosConexionCliente, dsc As tsl5.Datos.DatosSesionCliente, OtrosParametros As String)
        Dim tipo2 = Rutinas.FindType(Tipo)
        Dim newtype = tipo2.GetConstructor({}).Invoke({})
        ApCabLin.AbrirUcCL(newtype, VentanaContenedor.grupodoc, Nothing, dcfg, dcn, 0, dsc, OtrosParametros, Nothing, True, Nothing, AddressOf Diseño, AddressOf ErrorNoControladoApCL)
        Return newtype
    End Function

    Friend Shared Sub AbrirAp(ByVal uc As tsUserControl, Optional OtrosParametros As String = "")
        ' The screen opens unless the database is gestionseltefen, a latest version is recorded,
        ' and the running assembly version does not start with it. In that case the user is told
        ' to restart instead. A Nothing value compares equal to an empty string in VB, so it also
        ' lets the screen open.
        If Not (bdGestionSeltefen.gestionseltefenEntities.bdga.DataBase = "gestionseltefen" AndAlso UltimaVersionPrograma <> "") OrElse My.Application.Info.Version.ToString.StartsWith(UltimaVersionPrograma) Then
            uc.AbreAplicacionEnPestaña(Comun.dwi.grupodoc, Nothing, AddressOf Diseño, New tsWPF.tsUserControl.ErrorNoControlado(AddressOf ErrorNoControladoAp), OtrosParametros, Nothing, True)
        Else
            DevExpress.Xpf.Core.DXMessageBox.Show("Hay una nueva versión del programa. Salga del programa y vuelva a entrar para que se actualice")
        End If
    End Sub
    ''' <summary>
    ''' VentanaPrincipal is not used. The control opens in a generic window with Diseño and
    ''' ErrorNoControladoAp wired in, and that window is returned.
    ''' </summary>
    Friend Shared Function AbrirVentanaAP(VentanaPrincipal As DependencyObject, uc As tsUserControl) As dxwGenerica
        Return uc.AbreVentanaGenerica(Nothing, AddressOf Diseño, New tsWPF.tsUserControl.ErrorNoControlado(AddressOf ErrorNoControladoAp), "", Nothing)
    End Function
    ''' <summary>
    ''' Forwards everything and fixes the callbacks: no help function, Diseño for layouts and
    ''' ErrorNoControladoApCL for errors.
    ''' </summary>
    Friend Shared Sub AbrirUcCL(Aplicacion As tsWPF.IApCabLin, DocumentGroup As DevExpress.Xpf.Docking.DocumentGroup, TagsApARefrescar() As String, dcfg As tsl5.Datos.DatosConfiguracionCliente, dcn As tsl5.Datos.DatosConexionCliente, NumeroBD As Integer, dsc As tsl5.Datos.DatosSesionCliente, OtrosParametros As String, ValorCampoIndice As Object, Optional SoloUnNuevo As Boolean = True)
        tsWPF.ApCabLin.AbrirUcCL(Aplicacion, DocumentGroup, TagsApARefrescar, dcfg, dcn, NumeroBD, dsc, OtrosParametros, ValorCampoIndice, SoloUnNuevo, Nothing, AddressOf Diseño, AddressOf ErrorNoControladoApCL)
    End Sub

    Friend Shared Sub AbrirUcL(uc As tsWPF.IApLineas, DocumentGroup As DevExpress.Xpf.Docking.DocumentGroup, dcfg As tsl5.Datos.DatosConfiguracionCliente, dcn As tsl5.Datos.DatosConexionCliente, dsc As tsl5.Datos.DatosSesionCliente, OtrosParametros As String, Optional EditarEnDobleClick As Boolean = True, Optional FuncionAyuda As ApCabLin.Ayuda = Nothing, Optional FuncionDiseño As ApCabLin.Diseño = Nothing)
        ' Supplies 0 for NumeroBD and forwards to the fuller overload.
        AbrirUcL(uc, DocumentGroup, dcfg, dcn, 0, dsc, OtrosParametros, EditarEnDobleClick, FuncionAyuda, FuncionDiseño)
    End Sub

    Friend Shared Sub AbrirUcL(uc As tsWPF.IApLineas, DocumentGroup As DevExpress.Xpf.Docking.DocumentGroup, dcfg As tsl5.Datos.DatosConfiguracionCliente, dcn As tsl5.Datos.DatosConexionCliente, NumeroBD As Integer, dsc As tsl5.Datos.DatosSesionCliente, OtrosParametros As String, Optional EditarEnDobleClick As Boolean = True, Optional FuncionAyuda As ApCabLin.Ayuda = Nothing, Optional FuncionDiseño As ApCabLin.Diseño = Nothing)
        ' ApLineas.AbrirUcL receives neither NumeroBD nor the FuncionAyuda and FuncionDiseño
        ' arguments. The layout callback is always Diseño and the help argument is always Nothing.
        ApLineas.AbrirUcL(uc, DocumentGroup, dcfg, dcn, dsc, OtrosParametros, EditarEnDobleClick, Nothing, AddressOf Diseño, AddressOf ErrorNoControladoApL, Nothing)
    End Sub

    ''' <summary>
    ''' Unhandled-error callback for ApCabLin screens. A screenshot is attempted first; if the
    ''' capture throws, that error is swallowed and the report is filed without an image, so the
    ''' original exception still gets reported. The report is labelled with the hosted control's
    ''' type name.
    ''' </summary>
    Friend Shared Sub ErrorNoControladoApCL(Aplicacion As tsWPF.ApCabLin, ex As Exception)
        Dim imagen As Byte() = Nothing
        Try
            imagen = modExtensiones.ObtieneImagen(Comun.dwi, 1, 100)
        Catch

        End Try
        Utilidades.GeneraRegistroCorreoExcepcion(ex, Aplicacion.uc.GetType.ToString, False, imagen)
    End Sub

    ''' <summary>
    ''' Follows the same flow as ErrorNoControladoApCL, for ApLineas screens.
    ''' </summary>
    Friend Shared Sub ErrorNoControladoApL(Aplicacion As ApLineas, ex As Exception)
        Dim imagen As Byte() = Nothing
        Try
            imagen = modExtensiones.ObtieneImagen(Comun.dwi, 1, 100)
        Catch

        End Try
        Utilidades.GeneraRegistroCorreoExcepcion(ex, Aplicacion.uc.GetType.ToString, False, imagen)
    End Sub


    Friend Shared Sub ErrorNoControladoAp(Aplicacion As tsUserControl, ex As Exception)
        Dim imagen As Byte() = Nothing
        Try
            ' Only this overload checks for a missing main window up front; the others rely on the
            ' empty Catch to skip the screenshot.
            If Comun.dwi IsNot Nothing Then
                imagen = modExtensiones.ObtieneImagen(Comun.dwi, 1, 100)
            End If
        Catch

        End Try
        Utilidades.GeneraRegistroCorreoExcepcion(ex, Aplicacion.GetType.ToString, False, imagen)
    End Sub

    ''' <summary>
    ''' Overload for callers that only have a name; the string is used as the report label exactly
    ''' as given.
    ''' </summary>
    Friend Shared Sub ErrorNoControladoAp(Aplicacion As String, ex As Exception)
        Dim imagen As Byte() = Nothing
        Try
            imagen = modExtensiones.ObtieneImagen(Comun.dwi, 1, 100)
        Catch

        End Try
        Utilidades.GeneraRegistroCorreoExcepcion(ex, Aplicacion, False, imagen)
    End Sub

    Friend Shared Function Diseño(bd As ObjectContext, Operacion As OperacionDiseñoEnum, CodigoAplicacion As String, ByRef DescripcionDiseño As String, ByRef TodosUsuarios As Boolean, DiseñoActual() As Byte) As Byte()
        Try

            Select Case Operacion
                Case OperacionDiseñoEnum.Obtener
                    ' Assigning the ObjectContext to gestionseltefenEntities is a runtime cast, so
                    ' bd must be that context type or this line throws.
                    Dim bdged As gestionseltefenEntities = bd
                    ' Looks up the user's unnamed default, which is the row Nuevo writes and Case
                    ' Else deletes. Any followed by First runs two queries, and if several rows
                    ' match, the first one returned wins.
                    If bdged.ficherosconfiguracion.Any(Function(x) x.Codigo = CodigoAplicacion And (x.idUsuario = Utilidades.dsc.idUsuario) And (x.Descripcion Is Nothing OrElse x.Descripcion = "")) Then
                        Dim dise As ficherosconfiguracion = bdged.ficherosconfiguracion.First(Function(x) x.Codigo = CodigoAplicacion And (x.idUsuario = Utilidades.dsc.idUsuario) And (x.Descripcion Is Nothing OrElse x.Descripcion = ""))
                        Return dise.Configuracion
                    End If
                    Return Nothing
                ' Despite its name, this case loads: the user picks a saved layout, and its bytes
                ' are returned for the screen to apply.
                Case OperacionDiseñoEnum.Guardar


                    Dim bdged As gestionseltefenEntities = bd
                    ' First throws if the current user id has no usuarios row.
                    Dim esJalberen As Boolean = bdged.usuarios.First(Function(x) x.idUsuario = Utilidades.dsc.idUsuario).gruposusuarios.Descripcion = "JALBEREN"

                    ' JALBEREN members see every layout for this code, including other users'
                    ' personal ones. Everyone else sees only their own layouts plus the shared
                    ' ones.
                    Dim lista As List(Of DiseñoGuardado) = (From fc In bdged.ficherosconfiguracion Select fc.idFicheroConfiguracion, fc.idUsuario, fc.Descripcion, fc.Codigo Where Codigo = CodigoAplicacion And (idUsuario IsNot Nothing AndAlso idUsuario = Utilidades.dsc.idUsuario Or idUsuario Is Nothing Or esJalberen) _
                        Select New DiseñoGuardado With {.Descripcion = Descripcion, .TodosLosUsuarios = idUsuario Is Nothing, .idDiseño = idFicheroConfiguracion}).ToList


                    'Preguntar datos
                    Dim dcda As New dxwDiseñoColumnas(CodigoAplicacion, DescripcionDiseño, TodosUsuarios, True, lista, AddressOf DelegadoEliminarPlantilla)

                    ' ShowDialog returns a Nullable(Of Boolean), and comparing it with True makes
                    ' a closed or cancelled dialog count as not accepted.
                    If dcda.ShowDialog = True Then

                        Dim dise As ficherosconfiguracion = bdged.ficherosconfiguracion.First(Function(x) x.idFicheroConfiguracion = dcda._IdDiseño)

                        TodosUsuarios = dcda._TodosLosUsuarios
                        DescripcionDiseño = dcda._Descripcion
                        Return dise.Configuracion
                    End If
                    Return Nothing
                Case OperacionDiseñoEnum.Nuevo
                    ' Uses a fresh context rather than bd, so GuardarCambios here commits only the
                    ' default layout row.
                    Dim bdged As gestionseltefenEntities = gestionseltefenEntities.NuevoContexto(False, False, True, Nothing, True, Nothing)

                    Dim dise As ficherosconfiguracion

                    ' If the user already has an unnamed default, it is reused; otherwise one is
                    ' created with no description, so the next Obtener finds it.
                    If bdged.ficherosconfiguracion.Any(Function(x) x.Codigo = CodigoAplicacion And (x.idUsuario = Utilidades.dsc.idUsuario) And (x.Descripcion Is Nothing OrElse x.Descripcion = "")) Then
                        dise = bdged.ficherosconfiguracion.First(Function(x) x.Codigo = CodigoAplicacion And (x.idUsuario = Utilidades.dsc.idUsuario) And (x.Descripcion Is Nothing OrElse x.Descripcion = ""))
                    Else
                        dise = New ficherosconfiguracion
                        dise.Codigo = CodigoAplicacion
                        dise.idUsuario = Utilidades.dsc.idUsuario
                        dise.Descripcion = Nothing
                        bdged.AddToficherosconfiguracion(dise)
                    End If

                    dise.Configuracion = DiseñoActual
                    bdged.GuardarCambios()

                    Return Nothing
                Case OperacionDiseñoEnum.Guardar_Como
                    Dim bdged As gestionseltefenEntities = bd

                    ' Unlike the choose dialog, this list has no JALBEREN exception, so only the
                    ' user's own and shared layouts can be overwritten.
                    Dim lista As List(Of DiseñoGuardado) = (From fc In bdged.ficherosconfiguracion Select fc.idFicheroConfiguracion, fc.idUsuario, fc.Descripcion, fc.Codigo Where Codigo = CodigoAplicacion And (idUsuario IsNot Nothing AndAlso idUsuario = Utilidades.dsc.idUsuario Or idUsuario Is Nothing) _
                    Select New DiseñoGuardado With {.Descripcion = Descripcion, .TodosLosUsuarios = idUsuario Is Nothing, .idDiseño = idFicheroConfiguracion}).ToList

                    Dim dcda As New dxwDiseñoColumnas(CodigoAplicacion, DescripcionDiseño, TodosUsuarios, False, lista, AddressOf DelegadoEliminarPlantilla)

                    If dcda.ShowDialog() Then

                        TodosUsuarios = dcda._TodosLosUsuarios
                        DescripcionDiseño = dcda._Descripcion

                        Dim dise As ficherosconfiguracion

                        ' A returned id means the user picked an existing layout to overwrite, and
                        ' that row keeps its stored Descripcion. No id means a new row, which
                        ' takes its code and description from the dialog.
                        If dcda._IdDiseño IsNot Nothing Then
                            dise = bdged.ficherosconfiguracion.First(Function(x) x.idFicheroConfiguracion = dcda._IdDiseño)
                        Else
                            dise = New ficherosconfiguracion
                            bdged.AddToficherosconfiguracion(dise)
                            dise.Codigo = CodigoAplicacion
                            dise.Descripcion = dcda._Descripcion
                        End If
                        dise.idUsuario = Nothing
                        If Not CBool(dcda._TodosLosUsuarios) Then dise.idUsuario = Utilidades.dsc.idUsuario
                        dise.Configuracion = DiseñoActual
                        bdged.GuardarCambios()
                    End If
                    Return Nothing
                Case Else
                    ' Uses a fresh context, as in Nuevo, so the delete commits on its own.
                    Dim bdged As gestionseltefenEntities = gestionseltefenEntities.NuevoContexto(False, False, True, Nothing, True, Nothing)
                    ' This removes the user's unnamed default layout for this code, and does
                    ' nothing if there is none.
                    If bdged.ficherosconfiguracion.Any(Function(x) x.Codigo = CodigoAplicacion And (x.idUsuario = Utilidades.dsc.idUsuario) And (x.Descripcion Is Nothing OrElse x.Descripcion = "")) Then
                        bdged.ficherosconfiguracion.DeleteObject(bdged.ficherosconfiguracion.First(Function(x) x.Codigo = CodigoAplicacion And (x.idUsuario = Utilidades.dsc.idUsuario) And (x.Descripcion Is Nothing OrElse x.Descripcion = "")))
                        bdged.GuardarCambios()
                    End If
                    Return Nothing
            End Select
        Catch ex As Exception
            Throw
        End Try
    End Function


End Class
