' Reads a date range and search text from the editors, fetches a list of vf_polagrextendidas
' through ObtienePolizasAgrario, and binds it to gcPolizasAgrario and the DataContext. The query
' runs either on a background task with ContenedorAplicacion disabled, or on the UI thread under a
' splash screen. Errors are logged, then shown in a message box, and the Finally block always
' restores the container and splash state.
Imports DevExpress.Data.Filtering
Imports DevExpress.Utils
Imports DevExpress.Xpf.Core
Imports System.Data.Entity
Imports System.Linq.Dynamic
Imports System.Windows
Imports System.Windows.Media.Animation
Imports System.Windows.Threading
Imports bdGestionSeltefen
Imports DevExpress.Data
Imports DevExpress.Xpf.Grid
Imports DevExpress.Xpf.Editors
Imports tsWPF

Partial Public Class ucPolizasAgrario
    Inherits tsUserControl

    ''' <summary>
    ''' Being Async Sub, callers cannot await it, so every exception must be handled inside.
    ''' </summary>
    Public Async Sub ObtienePolizasAgrarioAsync(ByVal bd As gestionseltefenEntities, ByVal Background As Boolean)

        Try
            Try

                Dim tablaPolizas As New List(Of vf_polagrextendidas)

                ' Both bounds stay Nothing when their editor is empty, so an unset date reaches
                ' the query as null.
                Dim Filtro1 As Date? = New Date?
                Dim Filtro2 As Date? = New Date?

                If Not teFechaInicio.EditValue Is Nothing Then Filtro1 = CType(teFechaInicio.EditValue, Date?)
                If Not teFechaFin.EditValue Is Nothing Then Filtro2 = CType(teFechaFin.EditValue, Date?)

                ' Editor values are read here on the UI thread because the worker lambda cannot
                ' touch WPF controls.
                Dim CadBusqueda = teBusqueda.Text.Trim

                If Background Then

                    ' Disabling the container blocks new input while the task runs; Finally
                    ' re-enables it.
                    ContenedorAplicacion.IsEnabled = False

                    Await Task.Run(
                        Sub()

                            tablaPolizas = ObtienePolizasAgrario(Filtro1, Filtro2, CadBusqueda)

                        End Sub)

                Else
                    If Not DXSplashScreen.IsActive() Then
                        DXSplashScreen.Show(Of SplashScreenJalberen)(WindowStartupLocation.CenterScreen, Nothing, SplashScreenClosingMode.Default)
                    End If
                    DXSplashScreen.SetState("Buscando Pólizas ...")

                    ' This call blocks the UI thread until the query returns.
                    tablaPolizas = ObtienePolizasAgrario(Filtro1, Filtro2, CadBusqueda)

                End If

                ' Modifica los elementos del UI
                gcPolizasAgrario.ItemsSource = tablaPolizas
                Me.DataContext = tablaPolizas

            Catch ex As Exception
                FuncionesDinamicas.ErrorNoControladoAp(Me, ex)
                If DXSplashScreen.IsActive() Then DXSplashScreen.Close()
                DXMessageBox.Show(ex.Message, "Error")
            End Try
        Finally
            ' This also runs on the synchronous path, where the container was never disabled.
            ContenedorAplicacion.IsEnabled = True
            If DXSplashScreen.IsActive() Then DXSplashScreen.Close()
        End Try

    End Sub
End Class
