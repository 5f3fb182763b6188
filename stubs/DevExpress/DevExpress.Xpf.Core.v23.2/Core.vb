' Stand-in for DevExpress WPF core (DevExpress.Xpf.Core namespace of DevExpress.Xpf.Core.v23.2): only the members GestionSeltefen uses.
Imports System.Collections.ObjectModel
Imports System.Windows.Controls
Imports System.Windows.Markup
Imports System.Windows.Threading

Namespace DevExpress.Xpf.Core

    Public Class DXWindow
        Inherits Window
    End Class

    Public Class DXTabControl
        Inherits TabControl
        Public Shared ReadOnly SelectedTabIndexProperty As DependencyProperty = Registra("SelectedTabIndex", GetType(Integer), GetType(DXTabControl), twoWay:=True, changed:=Sub(d, e) CType(d, DXTabControl).SelectedIndex = CInt(e.NewValue))
        Public Property SelectedTabIndex As Integer
            Get
                Return SelectedIndex
            End Get
            Set(value As Integer)
                SetValue(SelectedTabIndexProperty, value)
            End Set
        End Property
        Public Property ItemHeaderMargin As Thickness
    End Class

    Public Class DXTabItem
        Inherits TabItem
    End Class

    Public Class DXDockPanel
        Inherits DockPanel
    End Class

    Public Class ObservableCollectionCore(Of T)
        Inherits ObservableCollection(Of T)
    End Class

    Public Enum SplashScreenClosingMode
        [Default]
        OnParentClosed
        ManualOnly
    End Enum

    ' Shows the splash window T on its own UI thread, as the real DXSplashScreen does.
    Public NotInheritable Class DXSplashScreen
        Private Shared win As Window, disp As Dispatcher
        Public Shared ReadOnly Property IsActive As Boolean
            Get
                Return win IsNot Nothing
            End Get
        End Property
        ''' <summary>
        ''' The owner and closingMode arguments are ignored in this stub, so OnParentClosed does not
        ''' close the splash when its owner closes, as it does in DevExpress; only Close ends it.
        ''' </summary>
        Public Shared Sub Show(Of T As New)(Optional startupLocation As WindowStartupLocation = WindowStartupLocation.CenterScreen, Optional owner As Object = Nothing, Optional closingMode As SplashScreenClosingMode = SplashScreenClosingMode.Default)
            If win IsNot Nothing Then Throw New InvalidOperationException("Splash screen is already shown.")
            Dim ready As New Threading.ManualResetEvent(False), err As Exception = Nothing
            Dim th As New Threading.Thread(Sub()
                                               Try
                                                   Dim o As Object = New T, w = TryCast(o, Window)
                                                   If w Is Nothing Then w = New Window With {.Content = o, .WindowStyle = WindowStyle.None, .SizeToContent = SizeToContent.WidthAndHeight}
                                                   w.WindowStartupLocation = startupLocation : w.ShowActivated = False : w.Topmost = True
                                                   w.Show()
                                                   win = w : disp = Dispatcher.CurrentDispatcher
                                               Catch ex As Exception
                                                   err = ex
                                               Finally
                                                   ready.Set()
                                               End Try
                                               If err Is Nothing Then Dispatcher.Run()
                                           End Sub)
            th.SetApartmentState(Threading.ApartmentState.STA)
            th.IsBackground = True
            th.Start()
            ready.WaitOne()
            If err IsNot Nothing Then Throw New InvalidOperationException("Splash screen could not be shown.", err)
        End Sub
        Public Shared Sub Show(Of T As New)(startLocation As WindowStartupLocation?, Optional owner As Object = Nothing, Optional closingMode As SplashScreenClosingMode = SplashScreenClosingMode.Default)
            Show(Of T)(startLocation.GetValueOrDefault(), owner, closingMode)
        End Sub
        Public Shared Sub Show(Of T As New)(windowStartupLocation As Object, Optional owner As Object = Nothing, Optional closingMode As SplashScreenClosingMode = SplashScreenClosingMode.Default)
            Show(Of T)(CType(windowStartupLocation, System.Windows.WindowStartupLocation), owner, closingMode)
        End Sub
        Public Shared Sub Close()
            Dim w = win, d = disp
            win = Nothing : disp = Nothing
            If d IsNot Nothing Then d.BeginInvoke(Sub()
                                                      w.Close()
                                                      d.InvokeShutdown()
                                                  End Sub)
        End Sub
        Public Shared Sub SetState(state As Object)
            Dim w = win, d = disp
            If d IsNot Nothing Then d.BeginInvoke(Sub() w.DataContext = state)
        End Sub
    End Class

    Public NotInheritable Class DXMessageBox
        ''' <summary>
        ''' Both overloads show the standard WPF MessageBox, not a DevExpress-themed dialog.
        ''' </summary>
        Public Shared Function Show(messageBoxText As String, Optional caption As String = "", Optional button As MessageBoxButton = MessageBoxButton.OK, Optional icon As MessageBoxImage = MessageBoxImage.None, Optional defaultResult As MessageBoxResult = MessageBoxResult.None) As MessageBoxResult
            Return MessageBox.Show(messageBoxText, caption, button, icon, defaultResult)
        End Function
        Public Shared Function Show(owner As Window, messageBoxText As String, Optional caption As String = "", Optional button As MessageBoxButton = MessageBoxButton.OK, Optional icon As MessageBoxImage = MessageBoxImage.None, Optional defaultResult As MessageBoxResult = MessageBoxResult.None) As MessageBoxResult
            Return MessageBox.Show(owner, messageBoxText, caption, button, icon, defaultResult)
        End Function
    End Class

    Public NotInheritable Class ApplicationThemeHelper
        ''' <summary>
        ''' Setting the name only stores it in this stub; in DevExpress it applies that theme to the
        ''' application's windows.
        ''' </summary>
        Public Shared Property ApplicationThemeName As String
        Public Shared Property ConfigurationUserLevel As System.Configuration.ConfigurationUserLevel
        ''' <summary>
        ''' This is an empty body in this stub; in DevExpress it loads the theme name saved in the
        ''' configuration into ApplicationThemeName.
        ''' </summary>
        Public Shared Sub UpdateApplicationThemeName()
        End Sub
    End Class

    Public NotInheritable Class ThemeManager
        ''' <summary>
        ''' The attached value is only stored in this stub; in DevExpress it applies that theme to
        ''' the element and its children.
        ''' </summary>
        Public Shared ReadOnly ThemeNameProperty As DependencyProperty = RegistraAdjunta("ThemeName", GetType(String), GetType(ThemeManager))
        Public Shared Function GetThemeName(o As DependencyObject) As String
            Return o.GetValue(ThemeNameProperty)
        End Function
        Public Shared Sub SetThemeName(o As DependencyObject, v As String)
            o.SetValue(ThemeNameProperty, v)
        End Sub
    End Class

    Public NotInheritable Class DXSerializer
        Public Shared ReadOnly SerializationIDProperty As DependencyProperty = RegistraAdjunta("SerializationID", GetType(String), GetType(DXSerializer))
        Public Shared Function GetSerializationID(o As DependencyObject) As String
            Return o.GetValue(SerializationIDProperty)
        End Function
        Public Shared Sub SetSerializationID(o As DependencyObject, v As String)
            o.SetValue(SerializationIDProperty, v)
        End Sub
    End Class

    ' No DevExpress image library here: the extension yields no image.
    Public Class DXImageExtension
        Inherits MarkupExtension
        Public Property Image As String
        Public Overrides Function ProvideValue(serviceProvider As IServiceProvider) As Object
            Return Nothing
        End Function
    End Class

End Namespace
