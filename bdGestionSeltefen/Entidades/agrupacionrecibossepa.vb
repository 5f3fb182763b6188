Partial Public Class agrupacionrecibossepa
    ''' <summary>
    ''' Fecha is required, while Comentarios and Concepto are free text.
    ''' </summary>
    <Key> Public Property idagrupacionrecibossepa As Integer
    Public Property Fecha As Date
    Public Property Comentarios As String
    Public Property Concepto As String
End Class
