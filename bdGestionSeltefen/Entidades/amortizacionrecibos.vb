Partial Public Class amortizacionrecibos
    <Key> Public Property idAmortizacion As Integer
    Public Property FechaAlta As Date
    Public Property FechaFinAmortizacion As Date
    ''' <summary>
    ''' Optional: recibos is Nothing when no receipt is linked.
    ''' </summary>
    Public Property idRecibo As Integer?
    <ForeignKey("idRecibo")> Public Overridable Property recibos As recibos
    ''' <summary>
    ''' Detail lines start as an empty set.
    ''' </summary>
    Public Overridable Property detallesamortizacionrecibos As ICollection(Of detallesamortizacionrecibos) = New HashSet(Of detallesamortizacionrecibos)
    Public Property FechaInicioAmortizacion As Date
End Class
