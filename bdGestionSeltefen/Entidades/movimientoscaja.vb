Partial Public Class movimientoscaja
    <Key> Public Property idMovimiento As Integer
    Public Property Fecha As Date?
    Public Property FechaCreacion As Date
    Public Property FechaSupervision As Date?
    Public Property idCaja As Integer
    Public Property idFacturaRecibida As Integer?
    Public Property idMovimientoCierre As Integer?
    Public Property idUsuario As Integer?
    Public Property Importe As Decimal
    ' The amount with its sign turned (a payment, a cost, counts positive), which the supplier invoice sums as paid.
    Public Property ImporteNegativo As Decimal
        Get
            Return -Importe
        End Get
        Set(value As Decimal)
            Importe = -value
        End Set
    End Property
    Public Property Observaciones As String
    Public Property Tipo As Integer
    Public Property idAlbaranEntrega As Integer?
    Public Property idFacturaEmitida As Integer?
    Public Property ReferenciaDocumento As String
    ' The party of the movement's invoice (a received one's supplier, else an issued one's customer), the list's RazonSocial column.
    <NotMapped> Public ReadOnly Property RazonSocial As String
        Get
            Return If(facturasrecibidas?.entidades?.RazonSocial, facturas?.entidades?.RazonSocial)
        End Get
    End Property
    Public Property tb As String
    <ForeignKey("idCaja")> Public Overridable Property cajas As cajas
    <ForeignKey("idFacturaEmitida")> Public Overridable Property facturas As facturas
    <ForeignKey("idFacturaRecibida")> Public Overridable Property facturasrecibidas As facturasrecibidas
    <ForeignKey("idUsuario")> Public Overridable Property usuarios As usuarios
    <ForeignKey("idMovimientoCierre")> Public Overridable Property movimientoscaja2 As movimientoscaja
End Class
