' Row of the receipt amortisation list (gestionseltefenEntities.Obtiene_ve_amortizacionrecibos).
Public Class ve_amortizacionrecibos
    Public Property idAmortizacion As Integer
    ''' <summary>
    ''' idRecibo, TotalRecibo, FechaBaja and both valuation fields are nullable, while both other
    ''' dates are not. ValorResidual is Decimal but ValorAmortizado is Double, so arithmetic between
    ''' them needs a conversion.
    ''' </summary>
    Public Property idRecibo As Integer?
    Public Property CodigoRecibo As String
    Public Property NumeroPoliza As String
    Public Property Tomador As String
    Public Property CIFTomador As String
    Public Property NumeroCuenta As String
    Public Property TotalRecibo As Double?
    Public Property FechaAlta As Date
    Public Property FechaFinAmortizacion As Date
    Public Property FechaBaja As Date?
    Public Property ValorAmortizado As Double?
    Public Property ValorResidual As Decimal?
End Class
