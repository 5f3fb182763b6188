' Stand-in for tsWPF (the maker's WPF framework): aControl.comandoBuscar, the search command that editors' search buttons
' name in the XAML (Command="tswpf:aControl.comandoBuscar"). A plain routed command: a button whose screen binds no
' handler to it stays disabled.
Imports System.Windows.Input

Namespace tsWPF
    Public Class aControl
        Public Shared ReadOnly Property comandoBuscar As New RoutedCommand("comandoBuscar", GetType(aControl))
    End Class
End Namespace
