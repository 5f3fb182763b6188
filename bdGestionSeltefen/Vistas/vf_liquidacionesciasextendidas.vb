' View vf_liquidacionesciasextendidas: insurer settlements with their type, insurer and payment.
Partial Public Class vf_liquidacionesciasextendidas
    <Key> Public Property idliquidacioncia As Integer
    ''' <summary>
    ''' idPagoLiquidacionCia and FechaPago are nullable, so a settlement can exist without a
    ''' payment.
    ''' </summary>
    Public Property idPagoLiquidacionCia As Integer?
    Public Property idCompania As Integer?
    Public Property idTipoLiquidacion As Integer
    Public Property TipoLiquidacion As String
    Public Property CodigoCia As String
    Public Property Compania As String
    Public Property Fecha As Date
    Public Property FechaPago As Date?
    Public Property NumeroGeneracion As Integer
    Public Property ReferenciaHP As String
    ''' <summary>
    ''' Importe is Decimal here, unlike the Double amounts of the receipt views.
    ''' </summary>
    Public Property Importe As Decimal
    Public Property NumeroRecibos As Long
End Class
