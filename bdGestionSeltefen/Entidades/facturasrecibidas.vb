Partial Public Class facturasrecibidas
    <Key> Public Property idFactura As Integer
    ''' <summary>
    ''' There are three slots of base, rate and quota. The bases are required Decimals, the quotas
    ''' nullable Decimals and the rates nullable Doubles.
    ''' </summary>
    Public Property BaseImponible1 As Decimal
    Public Property BaseImponible2 As Decimal
    Public Property BaseImponible3 As Decimal
    Public Property CuotaIVA1 As Decimal?
    Public Property CuotaIVA2 As Decimal?
    Public Property CuotaIVA3 As Decimal?
    Public Property FechaFactura As Date
    Public Property FechaPago As Date?
    Public Property FechaRegistro As Date
    ''' <summary>
    ''' NotMapped, so FicheroAdjuntoTMP lives only in memory and is never stored.
    ''' </summary>
    <NotMapped> Public Property FicheroAdjuntoTMP As String
    ''' <summary>
    ''' idProveedor is required, and its navigation is named entidades.
    ''' </summary>
    Public Property idProveedor As Integer
    ''' <summary>
    ''' ImportePagado and ImportePendiente are stored separately. Nothing in this class keeps them
    ''' summing to TotalFactura, so code that changes one must update the other.
    ''' </summary>
    Public Property ImportePagado As Decimal
    Public Property ImportePendiente As Decimal
    Public Property IRPF As Decimal
    Public Property NumeroFactura As String
    Public Property PorcentajeIRPF As Decimal
    Public Property PorcentajeIVA1 As Double?
    Public Property PorcentajeIVA2 As Double?
    Public Property PorcentajeIVA3 As Double?
    Public Property TotalBaseImponible As Decimal
    Public Property TotalFactura As Decimal
    Public Property TotalIVA As Decimal
    <ForeignKey("idProveedor")> Public Overridable Property entidades As entidades
    Public Property idFichero As Integer?
    ''' <summary>
    ''' ficheros1 reaches the stored file through the nullable idFichero.
    ''' </summary>
    <ForeignKey("idFichero")> Public Overridable Property ficheros1 As ficheros
    Public Overridable Property detallesfacturasrecibidas As ICollection(Of detallesfacturasrecibidas) = New HashSet(Of detallesfacturasrecibidas)
    ''' <summary>
    ''' Paired with movimientoscaja.facturasrecibidas; like the detail lines, it starts as an empty
    ''' HashSet.
    ''' </summary>
    <InverseProperty("facturasrecibidas")> Public Overridable Property movimientoscaja As ICollection(Of movimientoscaja) = New HashSet(Of movimientoscaja)
End Class
