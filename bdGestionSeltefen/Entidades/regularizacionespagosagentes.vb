Partial Public Class regularizacionespagosagentes
    <Key> Public Property idRegularizacion As Integer
    Public Property Concepto As String
    Public Property FechaCreacion As Date
    Public Property idAgente As Integer
    ''' <summary>
    ''' idLiquidacionAgente is nullable and linked, while idLiquidacionARRelacionada is required but
    ''' has no navigation.
    ''' </summary>
    Public Property idLiquidacionAgente As Integer?
    Public Property idLiquidacionARRelacionada As Integer
    ''' <summary>
    ''' idRecibo is required, so each row hangs off one recibos row, which lists it through
    ''' InverseProperty.
    ''' </summary>
    Public Property idRecibo As Integer
    Public Property Importe As Double
    Public Property Tipo As Integer
    <ForeignKey("idLiquidacionAgente")> Public Overridable Property liquidacionesagentes As liquidacionesagentes
    <ForeignKey("idRecibo")> Public Overridable Property recibos As recibos
End Class
