' Stand-in for tsWPF (the maker's WPF framework): its windows - dxwGenerica (a screen in a dialog), dxwIntervaloFechas,
' dxwDiseñoColumnas (grid layouts), tsInputBox, tsmensajes, SplashScreenJalberen.
' Plain WPF content, no styling.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Data

Namespace tsWPF
    Friend Module Dialogo
        ' A dialog body: the given rows, then Aceptar / Cancelar; Aceptar runs alAceptar (False keeps the window open).
        Friend Sub Monta(w As Window, filas As IEnumerable(Of UIElement), alAceptar As Func(Of Boolean))
            Dim sp As New StackPanel With {.Margin = New Thickness(10)}
            For Each f In filas
                sp.Children.Add(f)
            Next
            Dim botones As New StackPanel With {.Orientation = Orientation.Horizontal, .HorizontalAlignment = HorizontalAlignment.Right, .Margin = New Thickness(0, 10, 0, 0)}
            Dim ok As New Button With {.Content = "Aceptar", .IsDefault = True, .MinWidth = 80, .Margin = New Thickness(4)}
            Dim ko As New Button With {.Content = "Cancelar", .IsCancel = True, .MinWidth = 80, .Margin = New Thickness(4)}
            AddHandler ok.Click, Sub() If alAceptar Is Nothing OrElse alAceptar() Then w.DialogResult = True
            botones.Children.Add(ok) : botones.Children.Add(ko)
            sp.Children.Add(botones)
            w.Content = sp
            w.SizeToContent = SizeToContent.WidthAndHeight
            w.WindowStartupLocation = WindowStartupLocation.CenterOwner
            w.ResizeMode = ResizeMode.NoResize
        End Sub
    End Module

    ' A window holding one screen (tsUserControl.AbreVentanaGenerica); ShowDialog is True once the screen saved.
    Public Class dxwGenerica
        Inherits DevExpress.Xpf.Core.DXWindow
        Friend Guardado As Boolean
        ''' <summary>
        ''' Shadows, so only a call through a dxwGenerica reference runs this version: it returns
        ''' Guardado, never Nothing, and ignores the DialogResult that Window.ShowDialog returns. A
        ''' call through a Window reference still gets the window's DialogResult.
        ''' </summary>
        Public Shadows Function ShowDialog() As Boolean?
            MyBase.ShowDialog()
            Return Guardado
        End Function
    End Class

    Public Class dxwIntervaloFechas
        Inherits DevExpress.Xpf.Core.DXWindow
        Public Property FechaInicial As Date?
        Public Property FechaFinal As Date?
        Public Sub New(Optional FechaInicial As Date? = Nothing, Optional FechaFinal As Date? = Nothing, Optional Titulo As String = "Introduzca intervalo de Fechas", Optional PermiteVacias As Boolean = True, Optional SoloFechaInicial As Boolean = False)
            Me.FechaInicial = FechaInicial : Me.FechaFinal = FechaFinal
            Title = Titulo
            Dim di As New DatePicker With {.SelectedDate = FechaInicial}
            Dim df As New DatePicker With {.SelectedDate = FechaFinal, .IsEnabled = Not SoloFechaInicial}
            Monta(Me, {New Label With {.Content = "Fecha inicial"}, di, New Label With {.Content = "Fecha final"}, df},
                  Function()
                      If Not PermiteVacias AndAlso (di.SelectedDate Is Nothing OrElse (Not SoloFechaInicial AndAlso df.SelectedDate Is Nothing)) Then Return False
                      If di.SelectedDate.HasValue AndAlso df.SelectedDate.HasValue AndAlso df.SelectedDate < di.SelectedDate Then Return False
                      Me.FechaInicial = di.SelectedDate : Me.FechaFinal = df.SelectedDate
                      Return True
                  End Function)
        End Sub
    End Class

    ' Picks, names or deletes a saved grid layout; the choice is left in _IdDiseño, _Descripcion, _TodosLosUsuarios.
    Public Class dxwDiseñoColumnas
        Inherits DevExpress.Xpf.Core.DXWindow
        Public _IdDiseño As Integer?
        Public _Descripcion As String
        Public _TodosLosUsuarios As Boolean
        Public Sub New(CodigoAplicacion As String, Descripcion As String, TodosUsuarios As Boolean, SoloElegir As Boolean, Lista As List(Of DiseñoGuardado), Eliminar As Action(Of Integer))
            Title = "Diseños de " & CodigoAplicacion
            _Descripcion = Descripcion : _TodosLosUsuarios = TodosUsuarios
            Dim lb As New ListBox With {.ItemsSource = Lista, .DisplayMemberPath = "Descripcion", .Height = 200, .MinWidth = 300}
            Dim tb As New TextBox With {.Text = Descripcion, .IsEnabled = Not SoloElegir}
            Dim cb As New CheckBox With {.Content = "Para todos los usuarios", .IsChecked = TodosUsuarios, .IsEnabled = Not SoloElegir}
            Dim bt As New Button With {.Content = "Eliminar", .HorizontalAlignment = HorizontalAlignment.Left}
            AddHandler lb.SelectionChanged, Sub()
                                                Dim d = TryCast(lb.SelectedItem, DiseñoGuardado)
                                                If d IsNot Nothing Then tb.Text = d.Descripcion : cb.IsChecked = d.TodosLosUsuarios
                                            End Sub
            AddHandler bt.Click, Sub()
                                     Dim d = TryCast(lb.SelectedItem, DiseñoGuardado)
                                     If d Is Nothing OrElse Not d.idDiseño.HasValue OrElse Eliminar Is Nothing Then Return
                                     Eliminar(d.idDiseño.Value)
                                     Lista.Remove(d)
                                     lb.Items.Refresh()
                                 End Sub
            Monta(Me, {lb, bt, New Label With {.Content = "Descripción"}, tb, cb},
                  Function()
                      Dim d = TryCast(lb.SelectedItem, DiseñoGuardado)
                      If SoloElegir AndAlso d Is Nothing Then Return False
                      _IdDiseño = If(d IsNot Nothing, d.idDiseño, Nothing)
                      _Descripcion = tb.Text : _TodosLosUsuarios = cb.IsChecked = True
                      Return True
                  End Function)
        End Sub
    End Class

    Public Class tsInputBox
        Inherits DevExpress.Xpf.Core.DXWindow
        Public Property Valor As String
        Public Sub New(Titulo As String, Optional ValorInicial As String = "", Optional LongitudMaxima As Integer = 0)
            Title = Titulo
            Valor = ValorInicial
            Dim tb As New TextBox With {.Text = ValorInicial, .MaxLength = LongitudMaxima, .MinWidth = 250}
            Monta(Me, {New Label With {.Content = Titulo}, tb}, Function()
                                                                    Valor = tb.Text
                                                                    Return True
                                                                End Function)
        End Sub
    End Class

    Public Class tsmensajes
        Public Shared Sub Advertir(Mensaje As String, Optional Titulo As String = "Atención", Optional Propietario As Window = Nothing)
            If Propietario IsNot Nothing Then
                DevExpress.Xpf.Core.DXMessageBox.Show(Propietario, Mensaje, Titulo, MessageBoxButton.OK, MessageBoxImage.Warning)
            Else
                DevExpress.Xpf.Core.DXMessageBox.Show(Mensaje, Titulo, MessageBoxButton.OK, MessageBoxImage.Warning)
            End If
        End Sub
    End Class

    ' The splash window shown with DXSplashScreen.Show(Of SplashScreenJalberen); DXSplashScreen.SetState puts its text
    ' in DataContext.
    Public Class SplashScreenJalberen
        Inherits Window
        Public Sub New()
            WindowStyle = WindowStyle.None
            ResizeMode = ResizeMode.NoResize
            SizeToContent = SizeToContent.WidthAndHeight
            ShowInTaskbar = False
            Dim tb As New TextBlock With {.Margin = New Thickness(30), .MinWidth = 250, .Text = "Cargando ..."}
            tb.SetBinding(TextBlock.TextProperty, New Binding() With {.FallbackValue = "Cargando ...", .TargetNullValue = "Cargando ..."})
            Content = New Border With {.BorderThickness = New Thickness(1), .BorderBrush = Media.Brushes.Gray, .Child = tb}
        End Sub
    End Class
End Namespace
