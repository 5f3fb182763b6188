' View vf_recibos_estadisticas: receipts for production statistics; TipoProduccion is "EMISIÓN" in the policy's first
' year and "CARTERA" after it.
Partial Public Class vf_recibos_estadisticas
    <Key> Public Property idRecibo As Integer
    Public Property idAgente As Integer
    Public Property idSubAgente As Integer?
    Public Property idCompania As Integer
    Public Property idRamo As Integer
    Public Property Agente As String
    Public Property CiaNumeroPoliza As String
    Public Property TipoProduccion As String
    Public Property FechaEfecto As Date
    Public Property FechaBaja As Date?
    Public Property TotalRecibo As Double?
    Public Property TotalComision As Double?
    Public Property ComisionAgente As Double?
    Public Property SeltefenComisionTotal As Double?
End Class
