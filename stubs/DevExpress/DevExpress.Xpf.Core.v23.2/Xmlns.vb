' Stand-in for the XmlnsDefinition mappings of the DevExpress WPF assemblies folded into DevExpress.Xpf.Core.v23.2.
Imports System.Windows.Markup
' The grid draws an editor's buttons in its cells as the text editors draw them (TextEdit.Signo, ButtonInfo.Pulsa) and
' reads its view's AllowEditing through the editors' Niega.
<Assembly: Runtime.CompilerServices.InternalsVisibleTo("DevExpress.Xpf.Grid.v23.2")>
<Assembly: XmlnsDefinition("http://schemas.devexpress.com/winfx/2008/xaml/core", "DevExpress.Xpf.Core")>
<Assembly: XmlnsDefinition("http://schemas.devexpress.com/winfx/2008/xaml/core", "DevExpress.Xpf.Editors")>
<Assembly: XmlnsDefinition("http://schemas.devexpress.com/winfx/2008/xaml/core", "DevExpress.Xpf.Editors.Settings")>
<Assembly: XmlnsDefinition("http://schemas.devexpress.com/winfx/2008/xaml/editors", "DevExpress.Xpf.Editors")>
<Assembly: XmlnsDefinition("http://schemas.devexpress.com/winfx/2008/xaml/editors", "DevExpress.Xpf.Editors.Settings")>
<Assembly: XmlnsDefinition("http://schemas.devexpress.com/winfx/2008/xaml/editors", "DevExpress.Xpf.Editors.Validation")>
<Assembly: XmlnsDefinition("http://schemas.devexpress.com/winfx/2008/xaml/grid", "DevExpress.Xpf.Editors.Settings")>
<Assembly: XmlnsDefinition("http://schemas.devexpress.com/winfx/2008/xaml/bars", "DevExpress.Xpf.Bars")>
<Assembly: XmlnsDefinition("http://schemas.devexpress.com/winfx/2008/xaml/docking", "DevExpress.Xpf.Docking")>
<Assembly: XmlnsDefinition("http://schemas.devexpress.com/winfx/2008/xaml/ribbon", "DevExpress.Xpf.Ribbon")>
<Assembly: XmlnsDefinition("http://schemas.devexpress.com/winfx/2008/xaml/richedit", "DevExpress.Xpf.RichEdit")>
<Assembly: XmlnsDefinition("http://schemas.devexpress.com/winfx/2008/xaml/accordion", "DevExpress.Xpf.Accordion")>
<Assembly: XmlnsDefinition("http://schemas.devexpress.com/winfx/2008/xaml/office", "DevExpress.Xpf.Office.UI")>

Friend Module DPs
    Function Registra(name As String, t As Type, owner As Type, Optional def As Object = Nothing, Optional twoWay As Boolean = False, Optional changed As PropertyChangedCallback = Nothing) As DependencyProperty
        If def Is Nothing AndAlso t.IsValueType Then def = Activator.CreateInstance(t)
        Return DependencyProperty.Register(name, t, owner, New FrameworkPropertyMetadata(def, If(twoWay, FrameworkPropertyMetadataOptions.BindsTwoWayByDefault, FrameworkPropertyMetadataOptions.None), changed))
    End Function
    Function RegistraAdjunta(name As String, t As Type, owner As Type, Optional def As Object = Nothing) As DependencyProperty
        If def Is Nothing AndAlso t.IsValueType Then def = Activator.CreateInstance(t)
        Return DependencyProperty.RegisterAttached(name, t, owner, New FrameworkPropertyMetadata(def))
    End Function
End Module
