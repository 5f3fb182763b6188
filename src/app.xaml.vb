Imports System.Math
Partial Public Class Application

    ''' <summary>
    ''' Refreshes the application theme name through the DevExpress theme helper when the
    ''' application starts.
    ''' </summary>
    Private Sub OnAppStartup_UpdateThemeName(ByVal sender As Object, ByVal e As StartupEventArgs)
        DevExpress.Xpf.Core.ApplicationThemeHelper.UpdateApplicationThemeName()
    End Sub
    Private Sub App_DispatcherUnhandledException(ByVal sender As Object, ByVal e As System.Windows.Threading.DispatcherUnhandledExceptionEventArgs) Handles Me.DispatcherUnhandledException
        MsgBox(e.Exception.Message)
        ' Process unhandled exception
    End Sub


    Private Sub App_Startup(sender As Object, e As StartupEventArgs) Handles Me.Startup
        ' Only the startup thread gets the Spanish culture, so dates, numbers and currency
        ' formatted on it follow Spanish conventions, while other threads keep their own culture.
        System.Threading.Thread.CurrentThread.CurrentCulture = System.Globalization.CultureInfo.CreateSpecificCulture("es-ES")
        ' The data layer's reports (bdGestionSeltefen.Informes.GeneraPDF) are rendered by the program's report code.
        bdGestionSeltefen.Informes.Generador = AddressOf Informes.GeneraPDF
    End Sub
End Class
