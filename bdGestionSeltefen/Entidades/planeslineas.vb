Partial Public Class planeslineas
    <Key> Public Property idPlanLineas As Integer
    Public Property planLinea As String
End Class
