' One monthly line of a receipt amortisation (gestionseltefenEntities.Obtiene_ve_detallesamortizacionrecibos).
Public Class ve_detallesamortizacionrecibos
    Public Property idDetalle As Integer
    Public Property idAmortizacion As Integer
    Public Property idRecibo As Integer?
    Public Property CodigoRecibo As String
    Public Property Tomador As String
    Public Property CIFTomador As String
    Public Property Empresa As String
    Public Property NumeroCuenta As String
    Public Property DenominacionCuenta As String
    ''' <summary>
    ''' Unlike the list row, the amounts here are not nullable. ValorAmortizado and ValorAcumulado
    ''' are Double while ValorResidual is Decimal, so storing a Double result in ValorResidual is a
    ''' narrowing conversion that needs CDec under Option Strict On.
    ''' </summary>
    Public Property Mes As Integer
    Public Property FechaAplicacion As Date?
    Public Property FechaAlta As Date
    Public Property FechaBaja As Date?
    Public Property ValorAmortizado As Double
    Public Property ValorAcumulado As Double
    Public Property ValorResidual As Decimal
End Class
