<Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class dxwPolizassg
    Inherits DevExpress.Xpf.Core.DXWindow
    Implements System.Windows.Markup.IComponentConnector

    Private _contentLoaded As Boolean
    
    <System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("PresentationBuildTasks", "4.0.0.0"),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Never),  _
     System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Design", "CA1033:InterfaceMethodsShouldBeCallableByChildTypes"),  _
     System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Maintainability", "CA1502:AvoidExcessiveComplexity"),  _
     System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1800:DoNotCastUnnecessarily")>  _
    Public Sub InitializeComponent() Implements System.Windows.Markup.IComponentConnector.InitializeComponent
        If _contentLoaded Then
            Return
        End If
        _contentLoaded = true
        Dim resourceLocater As System.Uri = New System.Uri("/GestionSeltefen;component/ventanasemergentes/dxwpolizassg.xaml", System.UriKind.Relative)
        
        #ExternalSource("..\..\..\VentanasEmergentes\dxwPolizassg.xaml",26)
        System.Windows.Application.LoadComponent(Me, resourceLocater)
        
        #End ExternalSource
    End Sub
    
    <System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("PresentationBuildTasks", "4.0.0.0"),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Never),  _
     System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Design", "CA1033:InterfaceMethodsShouldBeCallableByChildTypes"),  _
     System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Maintainability", "CA1502:AvoidExcessiveComplexity"),  _
     System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1800:DoNotCastUnnecessarily")>  _
    Public Sub Connect(ByVal connectionId As Integer, ByVal target As Object) Implements System.Windows.Markup.IComponentConnector.Connect
        If (connectionId = 1) Then
            Me.grid = CType(target,System.Windows.Controls.Grid)
            Return
        End If
        If (connectionId = 2) Then
            Me.FiltrosAvanzados = CType(target,DevExpress.Xpf.LayoutControl.LayoutGroup)
            Return
        End If
        If (connectionId = 3) Then
            Me.cbIncluirTodos = CType(target,DevExpress.Xpf.Editors.CheckEdit)
            Return
        End If
        If (connectionId = 4) Then
            Me.teBusqueda = CType(target,DevExpress.Xpf.Editors.TextEdit)
            Return
        End If
        If (connectionId = 5) Then
            Me.tbCamposBusqueda = CType(target,System.Windows.Controls.TextBlock)
            Return
        End If
        If (connectionId = 6) Then
            Me.btBuscar = CType(target,System.Windows.Controls.Button)
            AddHandler Me.btBuscar.Click, New System.Windows.RoutedEventHandler(AddressOf Me.BtBuscar_Click)
            Return
        End If
        If (connectionId = 7) Then
            Me.gc = CType(target,tsWPF.tsGridControl)
            Return
        End If
        If (connectionId = 8) Then
            Me.tvPolizas = CType(target,tsWPF.tsTableView)
            Return
        End If
        If (connectionId = 9) Then
            Me.btAceptar = CType(target,System.Windows.Controls.Button)
            AddHandler Me.btAceptar.Click, New System.Windows.RoutedEventHandler(AddressOf Me.btAceptar_Click)
            Return
        End If
        If (connectionId = 10) Then
            Me.btCancelar = CType(target,System.Windows.Controls.Button)
            AddHandler Me.btCancelar.Click, New System.Windows.RoutedEventHandler(AddressOf Me.btCancelar_Click)
            Return
        End If
        Me._contentLoaded = true
    End Sub
    
    #ExternalSource("..\..\..\VentanasEmergentes\dxwPolizassg.xaml",16)
    <System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1823:AvoidUnusedPrivateFields")>  _
    Friend WithEvents grid As System.Windows.Controls.Grid
    
    #End ExternalSource
    
    
    #ExternalSource("..\..\..\VentanasEmergentes\dxwPolizassg.xaml",20)
    <System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1823:AvoidUnusedPrivateFields")>  _
    Friend WithEvents FiltrosAvanzados As DevExpress.Xpf.LayoutControl.LayoutGroup
    
    #End ExternalSource
    
    
    #ExternalSource("..\..\..\VentanasEmergentes\dxwPolizassg.xaml",23)
    <System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1823:AvoidUnusedPrivateFields")>  _
    Friend WithEvents cbIncluirTodos As DevExpress.Xpf.Editors.CheckEdit
    
    #End ExternalSource
    
    
    #ExternalSource("..\..\..\VentanasEmergentes\dxwPolizassg.xaml",24)
    <System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1823:AvoidUnusedPrivateFields")>  _
    Friend WithEvents teBusqueda As DevExpress.Xpf.Editors.TextEdit
    
    #End ExternalSource
    
    
    #ExternalSource("..\..\..\VentanasEmergentes\dxwPolizassg.xaml",26)
    <System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1823:AvoidUnusedPrivateFields")>  _
    Friend WithEvents tbCamposBusqueda As System.Windows.Controls.TextBlock
    
    #End ExternalSource
    
    
    #ExternalSource("..\..\..\VentanasEmergentes\dxwPolizassg.xaml",30)
    <System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1823:AvoidUnusedPrivateFields")>  _
    Friend WithEvents btBuscar As System.Windows.Controls.Button
    
    #End ExternalSource
    
    
    #ExternalSource("..\..\..\VentanasEmergentes\dxwPolizassg.xaml",35)
    <System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1823:AvoidUnusedPrivateFields")>  _
    Friend WithEvents gc As tsWPF.tsGridControl
    
    #End ExternalSource
    
    
    #ExternalSource("..\..\..\VentanasEmergentes\dxwPolizassg.xaml",37)
    <System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1823:AvoidUnusedPrivateFields")>  _
    Friend WithEvents tvPolizas As tsWPF.tsTableView
    
    #End ExternalSource
    
    
    #ExternalSource("..\..\..\VentanasEmergentes\dxwPolizassg.xaml",48)
    <System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1823:AvoidUnusedPrivateFields")>  _
    Friend WithEvents btAceptar As System.Windows.Controls.Button
    
    #End ExternalSource
    
    
    #ExternalSource("..\..\..\VentanasEmergentes\dxwPolizassg.xaml",49)
    <System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1823:AvoidUnusedPrivateFields")>  _
    Friend WithEvents btCancelar As System.Windows.Controls.Button
    
    #End ExternalSource
    
End Class
