Partial Public Class detallesamortizacionrecibos
    <Key> Public Property idDetalle As Integer
    Public Property idAmortizacion As Integer
    ''' <summary>
    ''' FechaAplicacion may be Nothing. ValorResidual is Decimal, while the other two amounts are
    ''' Double.
    ''' </summary>
    Public Property FechaAplicacion As Date?
    Public Property Mes As Integer
    Public Property ValorAcumulado As Double
    Public Property ValorAmortizado As Double
    Public Property ValorResidual As Decimal
End Class
