' Stand-in for DevExpress WPF docking (DevExpress.Xpf.Docking.v23.2): only the members GestionSeltefen uses.
' Drawn plainly: a layout group lines up its items (the last one fills), a document group shows its panels as tabs
' (a × on a tab closes its panel).
Imports System.Collections.ObjectModel
Imports System.Windows.Controls
Imports System.Windows.Markup

Namespace DevExpress.Xpf.Docking

    Public Enum ClosingBehavior
        [Default]
        HideToClosedPanelsCollection
        ImmediatelyRemove
    End Enum
    Public Enum FloatingMode
        Window
        Desktop
        Adorner
    End Enum
    Public Enum FloatingContainer
        [Default]
        DocumentHost
        FloatingWindow
    End Enum

    Public Class BaseLayoutItem
        Inherits ContentControl
        Public Shared ReadOnly CaptionProperty As DependencyProperty = Registra("Caption", GetType(Object), GetType(BaseLayoutItem))
        Public Property Caption As Object
            Get
                Return GetValue(CaptionProperty)
            End Get
            Set(value As Object)
                SetValue(CaptionProperty, value)
            End Set
        End Property
        Public Property ItemWidth As GridLength
        Public Property ItemHeight As GridLength
        ''' <summary>
        ''' In this stub only AllowClose is read, for the tab's ×. The other flags are stored and
        ''' ignored, whereas DevExpress uses them to show or hide the caption, pin, maximize and
        ''' menu buttons and to allow docking, floating and hiding.
        ''' </summary>
        Public Property AllowClose As Boolean = True
        Public Property AllowDock As Boolean = True
        Public Property AllowFloat As Boolean = True
        Public Property AllowHide As Boolean = True
        Public Property ShowCaption As Boolean = True
        Public Property ShowPinButton As Boolean = True
        Public Property ShowMaximizeButton As Boolean = True
        Public Property ShowDockMenuButton As Boolean = True
        ''' <summary>
        ''' ClosingBehavior is ignored here and on the manager. The × and RemovePanel always take
        ''' the panel out of its group's Items, where DevExpress can instead hide it to the closed
        ''' panels collection.
        ''' </summary>
        Public Property ClosingBehavior As ClosingBehavior
    End Class

    Public Class LayoutPanel
        Inherits BaseLayoutItem
        Public Property ShowBorder As Boolean = True
    End Class

    Public Class DocumentPanel
        Inherits LayoutPanel
    End Class

    <ContentProperty("Items")>
    Public Class LayoutGroup
        Inherits BaseLayoutItem
        Public ReadOnly Property Items As New ObservableCollection(Of BaseLayoutItem)
        Public Sub New()
            AddHandler Items.CollectionChanged, Sub(s, e)
                                                    If e.OldItems IsNot Nothing Then
                                                        For Each i In e.OldItems
                                                            RemoveLogicalChild(i)
                                                        Next
                                                    End If
                                                    If e.NewItems IsNot Nothing Then
                                                        For Each i In e.NewItems
                                                            AddLogicalChild(i)
                                                        Next
                                                    End If
                                                End Sub
            Content = Dibujo()
        End Sub
        Protected Overridable Function Dibujo() As ItemsControl
            Return New Alineados(Me)
        End Function
        Public Property Orientation As Orientation
        ''' <summary>
        ''' Not acted on in this stub, where an emptied group stays in the layout, while DevExpress
        ''' removes a group whose children have all been closed when this is True.
        ''' </summary>
        Public Property DestroyOnClosingChildren As Boolean = True
        Public Sub Add(item As BaseLayoutItem)
            Items.Add(item)
        End Sub
        Public Sub Clear()
            Items.Clear()
        End Sub
    End Class

    ' The items side by side (Orientation), each at its ItemWidth/ItemHeight when that is a fixed size.
    Friend Class Alineados
        Inherits ItemsControl
        Private ReadOnly Grupo As LayoutGroup
        Public Sub New(Grupo As LayoutGroup)
            Me.Grupo = Grupo
            ItemsPanel = New ItemsPanelTemplate(New FrameworkElementFactory(GetType(DockPanel)))
            ItemsSource = Grupo.Items
        End Sub
        Protected Overrides Sub PrepareContainerForItemOverride(element As DependencyObject, item As Object)
            MyBase.PrepareContainerForItemOverride(element, item)
            Dim i = DirectCast(item, BaseLayoutItem)
            If Grupo.Orientation = Orientation.Horizontal Then
                DockPanel.SetDock(i, Dock.Left)
                If i.ItemWidth.IsAbsolute Then i.Width = i.ItemWidth.Value
            Else
                DockPanel.SetDock(i, Dock.Top)
                If i.ItemHeight.IsAbsolute Then i.Height = i.ItemHeight.Value
            End If
        End Sub
    End Class

    Public Class DocumentGroup
        Inherits LayoutGroup
        Friend Pestañas As TabControl
        ' One tab per panel, headed by its Caption.
        Protected Overrides Function Dibujo() As ItemsControl
            Pestañas = New Pestañero With {.ItemsSource = Items}
            Return Pestañas
        End Function
    End Class

    ' A tab's header: the panel's Caption and, when the panel AllowClose, a × that closes it (takes it out of the group).
    Friend Class Pestañero
        Inherits TabControl
        Protected Overrides Sub PrepareContainerForItemOverride(element As DependencyObject, item As Object)
            MyBase.PrepareContainerForItemOverride(element, item)
            Dim panel = DirectCast(item, BaseLayoutItem), cabecera As New StackPanel With {.Orientation = Orientation.Horizontal}
            Dim titulo As New TextBlock With {.VerticalAlignment = VerticalAlignment.Center}
            titulo.SetBinding(TextBlock.TextProperty, New Data.Binding("Caption") With {.Source = panel})
            cabecera.Children.Add(titulo)
            If panel.AllowClose Then
                Dim cerrar As New Button With {.Content = "×", .Margin = New Thickness(6, 0, 0, 0), .Padding = New Thickness(3, 0, 3, 0), .ToolTip = "Cerrar"}
                AddHandler cerrar.Click, Sub() CType(ItemsSource, IList(Of BaseLayoutItem)).Remove(panel)
                cabecera.Children.Add(cerrar)
            End If
            CType(element, TabItem).Header = cabecera
        End Sub
    End Class

    Public Class DockController
        Public Sub New(manager As DockLayoutManager)
            Me.Manager = manager
        End Sub
        Public ReadOnly Property Manager As DockLayoutManager
        Public Sub Activate(item As BaseLayoutItem)
            Dim g = TryCast(LogicalTreeHelper.GetParent(item), DocumentGroup)
            If g IsNot Nothing Then g.Pestañas.SelectedItem = item
            item.Focus()
        End Sub
        Public Function RemovePanel(panel As BaseLayoutItem) As Boolean
            Dim g = TryCast(LogicalTreeHelper.GetParent(panel), LayoutGroup)
            If g Is Nothing Then Return False
            Return g.Items.Remove(panel)
        End Function
    End Class

    <ContentProperty("LayoutRoot")>
    Public Class DockLayoutManager
        Inherits ContentControl
        Public Sub New()
            DockController = New DockController(Me)
        End Sub
        Public Property LayoutRoot As LayoutGroup
            Get
                Return Content
            End Get
            Set(value As LayoutGroup)
                Content = value
            End Set
        End Property
        Public ReadOnly Property DockController As DockController
        ''' <summary>
        ''' Nothing floats in this stub, so FloatingMode and FloatingContainer are stored and
        ''' ignored.
        ''' </summary>
        Public Property FloatingMode As FloatingMode
        Public Property FloatingContainer As FloatingContainer
        Public Property AllowFloatingDocumentsToMDIChildren As Boolean
        Public Property ClosingBehavior As ClosingBehavior
    End Class

End Namespace
