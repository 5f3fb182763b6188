Partial Public Class movimientosbancarios
    <Key> Public Property idMovimientoBancario As Integer
    Public Property CodigoConcepto As String
    Public Property ConceptoPropio As String
    Public Property Detalle As String
    Public Property FechaOperacion As Date
    Public Property FechaValor As Date
    ''' <summary>
    ''' When this is Nothing, the movement is outside any conciliacionesbancarias row. That row is
    ''' reached through the navigation at the end.
    ''' </summary>
    Public Property idConciliacion As Integer?
    ''' <summary>
    ''' Importe is a Double, so comparing it with Decimal amounts elsewhere needs a conversion.
    ''' </summary>
    Public Property Importe As Double
    Public Property NumeroDocumento As String
    Public Property ReferenciaBanco As String
    ''' <summary>
    ''' This is nullable, so a movement can be stored without any extractosbancarios statement.
    ''' </summary>
    Public Property idExtracto As Integer?
    <ForeignKey("idExtracto")> Public Overridable Property extractosbancarios As extractosbancarios
    <ForeignKey("idConciliacion")> Public Overridable Property conciliacionesbancarias As conciliacionesbancarias
End Class
