Partial Public Class avant2__suborganizaciones
    <Key> Public Property idSuborganizacion As Integer
End Class
