Partial Public Class comisionesagentes
    ''' <summary>
    ''' Primary key. idAgente is required, while the nullable idCompania and idRamo make those links
    ''' optional, so companias or ramos is Nothing when its key is.
    ''' </summary>
    <Key> Public Property idComisionAgente As Integer
    ''' <summary>
    ''' The emission rates are Double and the cartera rates Decimal; VB does arithmetic that mixes
    ''' the two in Double.
    ''' </summary>
    Public Property ComisionMayorLimiteEmision As Double
    Public Property ComisionMenorIgualLimiteEmision As Double
    Public Property idAgente As Integer
    Public Property idCompania As Integer?
    Public Property idRamo As Integer?
    Public Property Limite As Decimal?
    Public Property ComisionMayorLimiteCartera As Decimal
    Public Property ComisionMenorIgualLimiteCartera As Decimal
    <ForeignKey("idCompania")> Public Overridable Property companias As companias
    <ForeignKey("idRamo")> Public Overridable Property ramos As ramos
End Class
