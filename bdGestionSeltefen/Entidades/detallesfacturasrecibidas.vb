Partial Public Class detallesfacturasrecibidas
    <Key> Public Property idDetalle As Integer
    Public Property Cantidad As Decimal
    Public Property Importe As Decimal
    ''' <summary>
    ''' PorcentajeIVA is Double while every amount is Decimal, so VB does arithmetic that mixes them
    ''' in Double.
    ''' </summary>
    Public Property PorcentajeIVA As Double
    Public Property Descripcion As String
    Public Property ImporteIva As Decimal
    Public Property ImporteIvaIncluido As Decimal
    Public Property Precio As Decimal
    Public Property Producto As String
End Class
