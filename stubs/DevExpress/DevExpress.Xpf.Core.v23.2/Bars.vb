' Stand-in for DevExpress WPF bars (DevExpress.Xpf.Bars namespace of DevExpress.Xpf.Core.v23.2): only the members GestionSeltefen uses.
Imports System.Collections.ObjectModel
Imports System.Windows.Controls
Imports System.Windows.Input
Imports System.Windows.Markup

Namespace DevExpress.Xpf.Bars

    Public Class ItemClickEventArgs
        Inherits RoutedEventArgs
        Public Sub New(item As BarItem, link As BarItemLink)
            Me.Item = item : Me.Link = link
        End Sub
        Public ReadOnly Property Item As BarItem
        Public ReadOnly Property Link As BarItemLink
    End Class
    Public Delegate Sub ItemClickEventHandler(sender As Object, e As ItemClickEventArgs)

    Public Class BarItem
        Inherits FrameworkContentElement
        Public Shared ReadOnly CommandProperty As DependencyProperty = Registra("Command", GetType(ICommand), GetType(BarItem))
        Public Shared ReadOnly ContentProperty As DependencyProperty = Registra("Content", GetType(Object), GetType(BarItem))
        Public Shared ReadOnly IsVisibleProperty As DependencyProperty = Registra("IsVisible", GetType(Boolean), GetType(BarItem), True)
        Public Event ItemClick As ItemClickEventHandler
        Public Property Command As ICommand
            Get
                Return GetValue(CommandProperty)
            End Get
            Set(value As ICommand)
                SetValue(CommandProperty, value)
            End Set
        End Property
        Public Property Content As Object
            Get
                Return GetValue(ContentProperty)
            End Get
            Set(value As Object)
                SetValue(ContentProperty, value)
            End Set
        End Property
        Public Property IsVisible As Boolean
            Get
                Return GetValue(IsVisibleProperty)
            End Get
            Set(value As Boolean)
                SetValue(IsVisibleProperty, value)
            End Set
        End Property
        Public Property CommandParameter As Object
        Public Property Glyph As System.Windows.Media.ImageSource
        Public Overridable Sub PerformClick()
            RaiseEvent ItemClick(Me, New ItemClickEventArgs(Me, Nothing))
            If Command IsNot Nothing AndAlso Command.CanExecute(CommandParameter) Then Command.Execute(CommandParameter)
        End Sub
    End Class

    Public Class BarButtonItem
        Inherits BarItem
    End Class

    Public Class BarCheckItem
        Inherits BarItem
        Public Shared ReadOnly IsCheckedProperty As DependencyProperty = Registra("IsChecked", GetType(Boolean?), GetType(BarCheckItem), False, True)
        Public Property IsChecked As Boolean?
            Get
                Return GetValue(IsCheckedProperty)
            End Get
            Set(value As Boolean?)
                SetValue(IsCheckedProperty, value)
            End Set
        End Property
    End Class

    <ContentProperty("ItemLinks")>
    Public Class BarSubItem
        Inherits BarItem
        Public ReadOnly Property ItemLinks As New ObservableCollection(Of BarItemLink)
    End Class

    Public Class BarSplitButtonItem
        Inherits BarItem
    End Class

    Public Class BarListItem
        Inherits BarItem
    End Class

    Public Class BarEditItem
        Inherits BarItem
        Public Shared ReadOnly EditValueProperty As DependencyProperty = Registra("EditValue", GetType(Object), GetType(BarEditItem), twoWay:=True)
        Public Property EditValue As Object
            Get
                Return GetValue(EditValueProperty)
            End Get
            Set(value As Object)
                SetValue(EditValueProperty, value)
            End Set
        End Property
        Public Property EditSettings As DevExpress.Xpf.Editors.Settings.BaseEditSettings
        Public Property EditWidth As Double
    End Class

    Public Class BarItemLink
        Inherits FrameworkContentElement
        ''' <summary>
        ''' Only the name string is kept in this stub; in DevExpress, a link with BarItemName is
        ''' bound to the BarManager item of that name, but no item is looked up here.
        ''' </summary>
        Public Property BarItemName As String
    End Class
    Public Class BarButtonItemLink
        Inherits BarItemLink
    End Class
    Public Class BarCheckItemLink
        Inherits BarItemLink
    End Class
    Public Class BarSubItemLink
        Inherits BarItemLink
    End Class
    Public Class BarEditItemLink
        Inherits BarItemLink
    End Class
    Public Class BarSplitButtonItemLink
        Inherits BarItemLink
    End Class
    Public Class BarListItemLink
        Inherits BarItemLink
    End Class

    <ContentProperty("Child")>
    Public Class BarManager
        Inherits Decorator
        Public ReadOnly Property Items As New ObservableCollection(Of BarItem)
    End Class

End Namespace
