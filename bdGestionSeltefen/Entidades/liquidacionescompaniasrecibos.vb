Partial Public Class liquidacionescompaniasrecibos
    <Key> Public Property idLiquidacionCompaniaRecibo As Integer
    Public Property idRecibo As Integer
    ''' <summary>
    ''' Importe is a Double here, while the parent's Importe is a Decimal, so sums mixing the two
    ''' need a conversion.
    ''' </summary>
    Public Property Importe As Double
    ''' <summary>
    ''' This is nullable, so a line can exist with no parent settlement. idRecibo is required.
    ''' </summary>
    Public Property idLiquidacionCia As Integer?
    <ForeignKey("idLiquidacionCia")> Public Overridable Property liquidacionescompanias As liquidacionescompanias
    <ForeignKey("idRecibo")> Public Overridable Property recibos As recibos
End Class
