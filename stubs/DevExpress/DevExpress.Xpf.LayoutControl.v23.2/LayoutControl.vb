' Stand-in for DevExpress WPF layout control (DevExpress.Xpf.LayoutControl.v23.2): only the members GestionSeltefen uses. Groups stack their children; no DevExpress renderer.
Imports System.Windows.Controls
Imports System.Windows.Data
Imports System.Windows.Markup

<Assembly: XmlnsDefinition("http://schemas.devexpress.com/winfx/2008/xaml/layoutcontrol", "DevExpress.Xpf.LayoutControl")>

Namespace DevExpress.Xpf.LayoutControl

    Public Enum LayoutGroupView
        Group
        GroupBox
        Tabs
    End Enum
    Public Enum LayoutItemLabelPosition
        Left
        Top
    End Enum
    Public Enum LayoutItemLabelsAlignment
        [Default]
        Local
    End Enum
    Public Enum GroupBoxDisplayMode
        Normal
        Light
    End Enum

    Public Class LayoutGroup
        Inherits StackPanel
        ''' <summary>
        ''' Header, View, ShowBorder, ScrollBars and the other group settings are stored but never
        ''' read, so this stub draws no header, group box, tabs, border or scroll bars, unlike
        ''' DevExpress, which renders them from these values.
        ''' </summary>
        Public Property Header As Object
        Public Property HeaderTemplate As DataTemplate
        Public Property GroupBoxStyle As Style
        Public Property GroupBoxHeaderTemplate As DataTemplate
        Public Property View As LayoutGroupView
        Public Property ItemSpace As Double
        Public Property ItemLabelsAlignment As LayoutItemLabelsAlignment
        Public Property ShowBorder As Boolean = True
        Public Property ScrollBars As ScrollBars
        Public Property TabHeaderPosition As Dock = Dock.Top
        Public Property GroupBoxDisplayMode As GroupBoxDisplayMode
        Public Property Padding As Thickness
        Public Property VerticalContentAlignment As VerticalAlignment
    End Class

    Public Enum ScrollBars
        None
        Horizontal
        Vertical
        Both
    End Enum

    Public Class LayoutControl
        Inherits LayoutGroup
        ''' <summary>
        ''' Nothing in this stub reads these attached values, so users get no interactive sizing or
        ''' collapsing here, unlike DevExpress, which offers them when they are set.
        ''' </summary>
        Public Shared ReadOnly AllowHorizontalSizingProperty As DependencyProperty = DependencyProperty.RegisterAttached("AllowHorizontalSizing", GetType(Boolean), GetType(LayoutControl), New PropertyMetadata(False))
        Public Shared ReadOnly AllowVerticalSizingProperty As DependencyProperty = DependencyProperty.RegisterAttached("AllowVerticalSizing", GetType(Boolean), GetType(LayoutControl), New PropertyMetadata(False))
        Public Shared ReadOnly IsCollapsibleProperty As DependencyProperty = DependencyProperty.RegisterAttached("IsCollapsible", GetType(Boolean), GetType(LayoutControl), New PropertyMetadata(False))
        Public Shared Function GetAllowHorizontalSizing(o As DependencyObject) As Boolean
            Return o.GetValue(AllowHorizontalSizingProperty)
        End Function
        Public Shared Sub SetAllowHorizontalSizing(o As DependencyObject, v As Boolean)
            o.SetValue(AllowHorizontalSizingProperty, v)
        End Sub
        Public Shared Function GetAllowVerticalSizing(o As DependencyObject) As Boolean
            Return o.GetValue(AllowVerticalSizingProperty)
        End Function
        Public Shared Sub SetAllowVerticalSizing(o As DependencyObject, v As Boolean)
            o.SetValue(AllowVerticalSizingProperty, v)
        End Sub
        Public Shared Function GetIsCollapsible(o As DependencyObject) As Boolean
            Return o.GetValue(IsCollapsibleProperty)
        End Function
        Public Shared Sub SetIsCollapsible(o As DependencyObject, v As Boolean)
            o.SetValue(IsCollapsibleProperty, v)
        End Sub
    End Class

    Public Class LayoutItem
        Inherits ContentControl
        Public Shared ReadOnly LabelProperty As DependencyProperty = DependencyProperty.Register("Label", GetType(Object), GetType(LayoutItem))
        Public Property Label As Object
            Get
                Return GetValue(LabelProperty)
            End Get
            Set(value As Object)
                SetValue(LabelProperty, value)
            End Set
        End Property
        Public Property LabelPosition As LayoutItemLabelPosition
        Public Property ShowLabel As Boolean = True
        Public Property ElementSpace As Double
        Public Property IsRequired As Boolean
        ' Drawn as the Label (left, or on top with LabelPosition Top; hidden without ShowLabel) beside the content,
        ' inside Padding.
        Private Shared ReadOnly Plantilla As ControlTemplate = HazPlantilla()
        Private Shared Function HazPlantilla() As ControlTemplate
            Dim panel As New FrameworkElementFactory(GetType(DockPanel))
            panel.SetBinding(FrameworkElement.MarginProperty, New Binding("Padding") With {.RelativeSource = RelativeSource.TemplatedParent})
            Dim etiqueta As New FrameworkElementFactory(GetType(ContentPresenter), "PART_Etiqueta")
            etiqueta.SetBinding(ContentPresenter.ContentProperty, New Binding("Label") With {.RelativeSource = RelativeSource.TemplatedParent})
            etiqueta.SetValue(FrameworkElement.VerticalAlignmentProperty, VerticalAlignment.Center)
            etiqueta.SetValue(FrameworkElement.MarginProperty, New Thickness(0, 0, 6, 2))
            Dim contenido As New FrameworkElementFactory(GetType(ContentPresenter))
            contenido.SetBinding(ContentPresenter.ContentProperty, New Binding("Content") With {.RelativeSource = RelativeSource.TemplatedParent})
            contenido.SetBinding(ContentPresenter.ContentTemplateProperty, New Binding("ContentTemplate") With {.RelativeSource = RelativeSource.TemplatedParent})
            panel.AppendChild(etiqueta)
            panel.AppendChild(contenido)
            Return New ControlTemplate(GetType(LayoutItem)) With {.VisualTree = panel}
        End Function
        Public Sub New()
            Template = Plantilla
        End Sub
        Public Overrides Sub OnApplyTemplate()
            MyBase.OnApplyTemplate()
            Dim etiqueta = TryCast(GetTemplateChild("PART_Etiqueta"), FrameworkElement)
            If etiqueta Is Nothing Then Return
            ' ShowLabel and LabelPosition are read only when the template is applied, so later
            ' changes to them are not shown in this stub, unlike DevExpress, which updates the
            ' label.
            etiqueta.Visibility = If(ShowLabel, Visibility.Visible, Visibility.Collapsed)
            DockPanel.SetDock(etiqueta, If(LabelPosition = LayoutItemLabelPosition.Top, Dock.Top, Dock.Left))
        End Sub
    End Class

    Public Class LayoutItemLabel
        Inherits ContentControl
    End Class

    Public Class EmptySpaceItem
        Inherits Control
    End Class

    Public Class GroupBox
        Inherits HeaderedContentControl
    End Class

End Namespace
