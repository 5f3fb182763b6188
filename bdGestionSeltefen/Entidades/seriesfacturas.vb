Partial Public Class seriesfacturas
    <Key> Public Property idSerieFactura As Integer
    Public Property Descripcion As String
    Public Property FechaBaja As Date?
    Public Property Serie As String
    Public Property TipoVerifactu As Decimal?
End Class
