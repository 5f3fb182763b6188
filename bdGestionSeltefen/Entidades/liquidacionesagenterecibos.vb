Partial Public Class liquidacionesagenterecibos
    ''' <summary>
    ''' Primary key. Each row ties one receipt to one agent settlement with an Importe, and
    ''' idRegularizacion may be Nothing.
    ''' </summary>
    <Key> Public Property idliquidacionesagenterecibo As Integer
    Public Property idRecibo As Integer
    Public Property idRegularizacion As Integer?
    Public Property Importe As Decimal
    Public Property idLiquidacionesAgente As Integer
    <ForeignKey("idLiquidacionesAgente")> Public Overridable Property liquidacionesagentes As liquidacionesagentes
    <ForeignKey("idRecibo")> Public Overridable Property recibos As recibos
End Class
