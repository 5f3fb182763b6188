Partial Public Class pagossiniestros_eiac
    <Key> Public Property idPagoEIAC As Integer
    ''' <summary>
    ''' This is a plain integer with no navigation property, so Entity Framework models no relation
    ''' from it.
    ''' </summary>
    Public Property idSiniestroEIAC As Integer
    Public Property FechaPago As Date
    Public Property Descripcion As String
    Public Property FechaExpedicion As Date?
    Public Property FechaSolicitud As Date?
    ''' <summary>
    ''' ImportePago is a Decimal. FechaPago is required, while FechaExpedicion and FechaSolicitud
    ''' are nullable.
    ''' </summary>
    Public Property ImportePago As Decimal
    Public Property Notas As String
    Public Property RefTransaccion As String
    Public Property TipoPago As String
End Class
