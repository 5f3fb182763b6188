Partial Public Class liquidacionescompanias
    ''' <summary>
    ''' Primary key. liquidacionescompaniasrecibos.idLiquidacionCia points here, and the
    ''' InverseProperty collection at the end is the other side of that link.
    ''' </summary>
    <Key> Public Property idLiquidacionCia As Integer
    Public Property Fecha As Date
    Public Property idAsiento As Integer
    Public Property idTipoLiquidacion As Integer
    Public Property Importe As Decimal
    Public Property NumeroGeneracion As Integer
    Public Property ReferenciaHP As String
    ''' <summary>
    ''' idTipoLiquidacion is not nullable, so every settlement must point at an enumeraciones row.
    ''' </summary>
    <ForeignKey("idTipoLiquidacion")> Public Overridable Property enumeraciones As enumeraciones
    ''' <summary>
    ''' When this is Nothing, the settlement belongs to no pagosliquidacionescias payment. That
    ''' payment's liquidacionescompanias collection is the other side of the link.
    ''' </summary>
    Public Property idPagoLiquidacionCia As Integer?
    <ForeignKey("idPagoLiquidacionCia")> Public Overridable Property pagosliquidacionescias As pagosliquidacionescias
    ''' <summary>
    ''' The collection starts as an empty set, so a new settlement can take receipt lines without a
    ''' null check.
    ''' </summary>
    <InverseProperty("liquidacionescompanias")> Public Overridable Property liquidacionescompaniasrecibos As ICollection(Of liquidacionescompaniasrecibos) = New HashSet(Of liquidacionescompaniasrecibos)
End Class
