Partial Public Class conceptosapuntes
    ''' <summary>
    ''' Primary key; the row holds only a Codigo and its Concepto text.
    ''' </summary>
    <Key> Public Property idConcepto As Integer
    Public Property Codigo As String
    Public Property Concepto As String
End Class
