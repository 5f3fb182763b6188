<Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class dxwMunicipios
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
        Dim resourceLocater As System.Uri = New System.Uri("/GestionSeltefen;component/ventanasemergentes/dxwmunicipios.xaml", System.UriKind.Relative)
        
        #ExternalSource("..\..\..\VentanasEmergentes\dxwMunicipios.xaml",26)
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
            Me.gc = CType(target,tsWPF.tsGridControl)
            Return
        End If
        If (connectionId = 3) Then
            Me.tv = CType(target,tsWPF.tsTableView)
            Return
        End If
        If (connectionId = 4) Then
            Me.btAceptar = CType(target,System.Windows.Controls.Button)
            AddHandler Me.btAceptar.Click, New System.Windows.RoutedEventHandler(AddressOf Me.btAceptar_Click)
            Return
        End If
        If (connectionId = 5) Then
            Me.btCancelar = CType(target,System.Windows.Controls.Button)
            AddHandler Me.btCancelar.Click, New System.Windows.RoutedEventHandler(AddressOf Me.btCancelar_Click)
            Return
        End If
        Me._contentLoaded = true
    End Sub
    
    #ExternalSource("..\..\..\VentanasEmergentes\dxwMunicipios.xaml",16)
    <System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1823:AvoidUnusedPrivateFields")>  _
    Friend WithEvents grid As System.Windows.Controls.Grid
    
    #End ExternalSource
    
    
    #ExternalSource("..\..\..\VentanasEmergentes\dxwMunicipios.xaml",26)
    <System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1823:AvoidUnusedPrivateFields")>  _
    Friend WithEvents gc As tsWPF.tsGridControl
    
    #End ExternalSource
    
    
    #ExternalSource("..\..\..\VentanasEmergentes\dxwMunicipios.xaml",35)
    <System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1823:AvoidUnusedPrivateFields")>  _
    Friend WithEvents tv As tsWPF.tsTableView
    
    #End ExternalSource
    
    
    #ExternalSource("..\..\..\VentanasEmergentes\dxwMunicipios.xaml",39)
    <System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1823:AvoidUnusedPrivateFields")>  _
    Friend WithEvents btAceptar As System.Windows.Controls.Button
    
    #End ExternalSource
    
    
    #ExternalSource("..\..\..\VentanasEmergentes\dxwMunicipios.xaml",40)
    <System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1823:AvoidUnusedPrivateFields")>  _
    Friend WithEvents btCancelar As System.Windows.Controls.Button
    
    #End ExternalSource
    
End Class
