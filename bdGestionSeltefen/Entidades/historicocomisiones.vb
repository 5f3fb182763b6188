Partial Public Class historicocomisiones
    <Key> Public Property idHistoricoComisiones As Integer
    ''' <summary>
    ''' Ano, Mes and dia are separate Integers beside the Date fechaIncorporacion, and nothing in
    ''' this class keeps them in step.
    ''' </summary>
    Public Property Ano As Integer
    ''' <summary>
    ''' The agent's and own commissions and incentives are Double, while the totals and the base are
    ''' Decimal; the two nullable Decimals may be Nothing.
    ''' </summary>
    Public Property comisionAgente As Double
    Public Property comisionesNIFNuevo As Decimal?
    Public Property comisionesTomadorPropio As Decimal?
    Public Property comisionSeltefen As Double
    Public Property dia As Integer
    Public Property fechaIncorporacion As Date
    Public Property fechaLiquidacion As Date?
    Public Property idCodigoAgente As Integer
    Public Property idPolizaAgrario As Integer
    Public Property incentivoAgente As Double
    Public Property incentivoSeltefen As Double
    Public Property Mes As Integer
    Public Property nombreFichero As String
    Public Property numeroLiquidacion As String
    Public Property primaBaseDeCalculo As Decimal
    Public Property TotalComisionAgente As Decimal
    Public Property totalComisiones As Decimal
    Public Property ReferenciaHP As String
    ''' <summary>
    ''' idLiquidacionAgente is a nullable Integer with no navigation here, unlike the required
    ''' policy and agent keys below.
    ''' </summary>
    Public Property idLiquidacionAgente As Integer?
    <ForeignKey("idPolizaAgrario")> Public Overridable Property polizasagrario As polizasagrario
    <ForeignKey("idCodigoAgente")> Public Overridable Property agentes As agentes
End Class
