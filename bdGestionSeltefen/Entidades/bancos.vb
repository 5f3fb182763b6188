Partial Public Class bancos
    <Key> Public Property idBanco As Integer
    Public Property BIC As String
    Public Property Codigo As String
    Public Property Nombre As String
    ''' <summary>
    ''' Obsoleto is held as text, not as a Boolean.
    ''' </summary>
    Public Property Obsoleto As String
End Class
