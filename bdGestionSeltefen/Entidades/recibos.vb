Imports System.Xml.Serialization

Partial Public Class recibos
    <Key> Public Property idRecibo As Integer
    Public Property BaseComisionAgente As Double?
    Public Property BloquearFacturacion As Boolean
    Public Property BonificacionORecargo As Decimal?
    Public Property CausaBaja As String
    Public Property CodigoRecibo As String
    Public Property ComisionAgente As Double?
    Public Property Consorcio As Decimal?
    Public Property DiferenciaComision As Decimal
    Public Property Estado As Boolean
    Public Property FechaAsientoDevueltoBanco As Date?
    Public Property FechaAsientoDevueltoCia As Date?
    Public Property FechaAsientoLiquidacionCia As Date?
    Public Property FechaBaja As Date?
    Public Property FechaDevolucionBanco As Date?
    Public Property FechaEfecto As Date
    Public Property FechaFacturacion As Date?
    Public Property FechaFin As Date?
    Public Property FechaImpresionTalon As Date
    Public Property FechaInicio As Date
    Public Property FechaModificacion As Date
    Public Property FechaPago As Date?
    Public Property FechaRecepcionCia As Date?
    Public Property FechaVencimiento As Date
    Public Property IBAN As String
    Public Property IBANCorrecto As Boolean
    Public Property idAgente As Integer?
    Public Property idAsientoDevueltoBanco As Integer?
    Public Property idAsientoFacturacion As Integer?
    Public Property idCausaBaja As Integer?
    Public Property idCausaDevolucion As Integer?
    Public Property idPoliza As Integer
    Public Property idRemesa As Integer?
    Public Property idSituacion As Integer?
    Public Property idSubagente As Integer?
    Public Property idTipo As Integer
    Public Property idTipoPago As Integer?
    Public Property idUsuario As Integer?
    Public Property Imploex As String
    Public Property Impuesto As Decimal?
    Public Property LiquidoCia As Decimal
    Public Property NumeroRecibo As String
    Public Property PorcentajeComisionAgente As Double
    Public Property PrimaNeta As Double?
    Public Property SeltefenComisionTotal As Decimal?
    Public Property Sobrecomision As Decimal?
    Public Property RecargoExterno As Decimal?
    Public Property TipoRecibo As String
    Public Property TotalComision As Double?
    Public Property TotalRecibo As Double?
    Public Property vencord As String
    Public Property idAgrupacionRecibosSepa As Integer?
    Public Property idRecibosSEPA As Integer?
    Public Property NumeroSuplemento As String
    <XmlIgnore> <ForeignKey("idAgente")> Public Overridable Property agentes As agentes
    <XmlIgnore> <ForeignKey("idTipo")> Public Overridable Property enumeraciones1 As enumeraciones
    <XmlIgnore> <ForeignKey("idTipoPago")> Public Overridable Property enumeraciones2 As enumeraciones
    <XmlIgnore> <ForeignKey("idPoliza")> Public Overridable Property polizassg As polizassg
    <XmlIgnore> <ForeignKey("idRemesa")> Public Overridable Property remesas As remesas
    <XmlIgnore> <ForeignKey("idSubagente")> Public Overridable Property subagentes As subagentes
    <XmlIgnore> <InverseProperty("recibos")> Public Overridable Property documentospolizassg As ICollection(Of documentospolizassg) = New HashSet(Of documentospolizassg)
    <XmlIgnore> <InverseProperty("recibos")> Public Overridable Property liquidacionesagenterecibos As ICollection(Of liquidacionesagenterecibos) = New HashSet(Of liquidacionesagenterecibos)
    <XmlIgnore> <InverseProperty("recibos")> Public Overridable Property liquidacionescompaniasrecibos As ICollection(Of liquidacionescompaniasrecibos) = New HashSet(Of liquidacionescompaniasrecibos)
    <XmlIgnore> <InverseProperty("recibos")> Public Overridable Property regularizacionespagosagentes As ICollection(Of regularizacionespagosagentes) = New HashSet(Of regularizacionespagosagentes)
End Class
