Partial Public Class aplicacionesasientos
    <Key> Public Property idAplicacion As Integer
    Public Property Tipo As Integer
End Class
