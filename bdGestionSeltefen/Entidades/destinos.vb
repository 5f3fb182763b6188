Partial Public Class destinos
    ''' <summary>
    ''' Primary key; each row holds only a Concepto text.
    ''' </summary>
    <Key> Public Property idDestino As Integer
    Public Property Concepto As String
End Class
