Partial Public Class liquidacionesagentes
    ''' <summary>
    ''' Primary key. liquidacionesagenterecibos.idLiquidacionesAgente refers to it, and the
    ''' collection below is paired with that reference.
    ''' </summary>
    <Key> Public Property idLiquidacionAgente As Integer
    ''' <summary>
    ''' Amounts and percentages are Double. Nothing in this class derives IVA or IRPF from
    ''' BaseImponible, so code that fills the row must keep them consistent.
    ''' </summary>
    Public Property BaseImponible As Double
    Public Property BrutoComisiones As Double
    Public Property CIF As String
    Public Property Fecha As Date
    Public Property FechaFactura As Date?
    ''' <summary>
    ''' idAgente is nullable, so agentes may be Nothing; among the keys, only idTipoLiquidacion is
    ''' required.
    ''' </summary>
    Public Property idAgente As Integer?
    Public Property idAsiento As Integer?
    Public Property IdCorreo As Integer?
    Public Property idSerieFactura As Integer?
    Public Property idTipoLiquidacion As Integer
    Public Property Importe As Double
    Public Property IRPF As Double
    Public Property IVA As Double
    Public Property NumeroFactura As String
    Public Property NumeroGeneracion As String
    Public Property PorcentajeIRPF As Double
    Public Property PorcentajeIVA As Double
    Public Property RazonSocial As String
    Public Property ReferenciaHP As String
    <ForeignKey("idAgente")> Public Overridable Property agentes As agentes
    <ForeignKey("idTipoLiquidacion")> Public Overridable Property enumeraciones As enumeraciones
    Public Property idFichero As Integer?
    <ForeignKey("idFichero")> Public Overridable Property ficheros As ficheros
    <ForeignKey("idSerieFactura")> Public Overridable Property seriesfacturas As seriesfacturas
    ''' <summary>
    ''' Both collections pair with a liquidacionesagentes navigation on the child class, and both
    ''' start as empty HashSets.
    ''' </summary>
    <InverseProperty("liquidacionesagentes")> Public Overridable Property liquidacionesagenterecibos As ICollection(Of liquidacionesagenterecibos) = New HashSet(Of liquidacionesagenterecibos)
    <InverseProperty("liquidacionesagentes")> Public Overridable Property regularizacionespagosagentes As ICollection(Of regularizacionespagosagentes) = New HashSet(Of regularizacionespagosagentes)
    Public Property EnlaceQR As String
End Class
