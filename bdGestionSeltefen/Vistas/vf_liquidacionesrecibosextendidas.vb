' View vf_liquidacionesrecibosextendidas: the receipt lines of insurer settlements with receipt and policy data.
Partial Public Class vf_liquidacionesrecibosextendidas
    <Key> Public Property idLiquidacionCompaniaRecibo As Integer
    Public Property idLiquidacionCia As Integer
    ''' <summary>
    ''' idPagoLiquidacionCia is a non-nullable Integer here, whereas vf_liquidacionesciasextendidas
    ''' allows Nothing for it.
    ''' </summary>
    Public Property idPagoLiquidacionCia As Integer
    Public Property idRecibo As Integer
    Public Property idPoliza As Integer
    Public Property CodigoRecibo As String
    Public Property numeroPoliza As String
    Public Property nombreTomador As String
    Public Property nombreCobrador As String
    Public Property estadoPoliza As String
    Public Property totalRecibo As Double?
    ''' <summary>
    ''' totalCia is a plain Double while totalRecibo, totalASG and importeRecibido are nullable.
    ''' </summary>
    Public Property totalCia As Double
    Public Property totalASG As Double?
    Public Property importeRecibido As Double?
    ''' <summary>
    ''' Both pending flags are text, not Boolean, so tests on them compare string values.
    ''' </summary>
    Public Property pendientePagoCia As String
    Public Property pendientePagoVigenciaRecibo As String
End Class
