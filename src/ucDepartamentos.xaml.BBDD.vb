' Loads the department records that match the search box text and binds the resulting list to the
' grid and to the control's DataContext. With Background set, the container is disabled and the
' query runs on a worker thread; otherwise a splash screen is shown and the query runs on the
' calling thread. Errors close the splash and show a message box, and the Finally block re-enables
' the container and closes the splash on both paths.
Imports bdGestionSeltefen
Imports System.Windows
Partial Public Class ucDepartamentos

    Public Async Sub ObtieneDepartamentosAsync(bd As gestionseltefenEntities, Background As Boolean)
        Try
            Dim l As New List(Of bdGestionSeltefen.departamentos)
            ' The text is read here on the calling thread, so the worker lambda gets a plain
            ' string and never touches the control.
            Dim TextoBusqueda As String = teBusqueda.Text.Trim
            If Background Then
                ContenedorAplicacion.IsEnabled = False
                Await Task.Run(Sub()
                                   l = ObtieneDepartamentos(bd, Background, TextoBusqueda)
                               End Sub)
            Else
                If Not DevExpress.Xpf.Core.DXSplashScreen.IsActive Then
                    DevExpress.Xpf.Core.DXSplashScreen.Show(Of tsWPF.SplashScreenJalberen)(WindowStartupLocation.CenterScreen, owner:=Nothing, closingMode:=Nothing)
                End If
                DevExpress.Xpf.Core.DXSplashScreen.SetState("Buscando Departamentos ...")
                l = ObtieneDepartamentos(bd, Background, TextoBusqueda)
            End If
            ' After the Await, execution resumes on the UI context, so the grid can be assigned
            ' directly.
            gc.ItemsSource = l
            Me.DataContext = l
        Catch ex As Exception
            ' The splash is closed before the error box so the message is not shown while the
            ' splash is still up.
            If DevExpress.Xpf.Core.DXSplashScreen.IsActive Then
                DevExpress.Xpf.Core.DXSplashScreen.Close()
            End If
            DevExpress.Xpf.Core.DXMessageBox.Show(ex.Message, "Error")
        Finally
            ContenedorAplicacion.IsEnabled = True
            If DevExpress.Xpf.Core.DXSplashScreen.IsActive Then
                DevExpress.Xpf.Core.DXSplashScreen.Close()
            End If
        End Try
    End Sub


End Class
