' Stand-in for tsWPF (the maker's WPF screen framework): Permisos, the rights a user has on a screen.
' Plain class with no WPF type, so the data layer can use it under Mono.
Namespace tsWPF
    Public Class Permisos
        Public Property Consultar As Boolean
        Public Property Nuevos As Boolean
        Public Property Modificar As Boolean
        Public Property Eliminar As Boolean
        Public Property Impresion As Boolean
        Public Property Otros As Boolean
    End Class
End Namespace
