' View vf_recibosextendidos_lc: receipts as the insurer settlements see them (settled, returned or uncollected dates).
Partial Public Class vf_recibosextendidos_lc
    ''' <summary>
    ''' &lt;Key&gt; makes idRecibo the entity key, so each row of the view is identified by its
    ''' receipt id alone.
    ''' </summary>
    <Key> Public Property idRecibo As Integer
    Public Property idPoliza As Integer
    Public Property idCompania As Integer
    ''' <summary>
    ''' idCausaBaja is nullable, like the optional dates below, and stays Nothing for a receipt that
    ''' has no cancellation cause.
    ''' </summary>
    Public Property idCausaBaja As Integer?
    Public Property idTipoPago As Integer
    Public Property CodigoRecibo As String
    Public Property NumeroRecibo As String
    Public Property TipoRecibo As String
    Public Property NumeroPoliza As String
    Public Property CodigoCia As String
    Public Property Compania As String
    Public Property Tomador As String
    Public Property MotivoBajaCia As String
    Public Property CodigoDevolucionBanco As String
    Public Property FechaEfecto As Date
    Public Property FechaVencimiento As Date
    Public Property FechaBaja As Date?
    Public Property FechaPago As Date?
    Public Property FechaFacturacion As Date?
    Public Property FechaDevolucionBanco As Date?
    Public Property FechaRemesa As Date?
    Public Property FechaLiquidacionCia As Date?
    Public Property FechaDescobroCia As Date?
    Public Property TotalRecibo As Double?
    Public Property TotalComision As Double?
    Public Property ComisionReciboPrimaNeta As Double?
    Public Property SeltefenComisionConsorcio As Double?
    Public Property SeltefenRecargoExterno As Double?
    ''' <summary>
    ''' LiquidoCia is a non-nullable Double, unlike the other amounts, so every row of the view must
    ''' give it a value for the rows to be materialised.
    ''' </summary>
    Public Property LiquidoCia As Double
End Class
