' View vf_liquidacionesagentesverifactu: agent settlements (invoices) with the state of their latest Verifactu record.
Partial Public Class vf_liquidacionesagentesverifactu
    <Key> Public Property idLiquidacionAgente As Integer
    Public Property idAgente As Integer?
    Public Property idFactura As Integer?
    Public Property idTipoLiquidacion As Integer
    Public Property AgenteCodigo As String
    Public Property Agente As String
    Public Property AgenteCodigoDescripcion As String
    Public Property AgenteEmpresaCifNif As String
    Public Property NumeroFactura As String
    Public Property NumeroLiquidacion As String
    Public Property TipoLiquidacion As String
    Public Property Fecha As Date
    ''' <summary>
    ''' FechaFactura is nullable while the settlement's Fecha is not, so code that reads the invoice
    ''' date must handle Nothing.
    ''' </summary>
    Public Property FechaFactura As Date?
    Public Property Año As Integer
    Public Property Mes As Integer
    Public Property Importe As Double
    ''' <summary>
    ''' Estado is a nullable integer code rather than an enumeration, so callers compare raw values
    ''' and must allow Nothing.
    ''' </summary>
    Public Property Estado As Integer?
End Class
