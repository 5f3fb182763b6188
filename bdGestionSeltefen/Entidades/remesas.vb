Partial Public Class remesas
    <Key> Public Property idRemesa As Integer
    Public Property Fecha As Date?
    Public Property FechaCreacion As Date
    Public Property IBAN As String
    Public Property idAsiento As Integer?
    ''' <summary>
    ''' idAsiento, idFichero and idTipo are nullable. idTipo has no navigation property.
    ''' </summary>
    Public Property idFichero As Integer?
    Public Property idTipo As Integer?
    <ForeignKey("idAsiento")> Public Overridable Property asientos As asientos
    <ForeignKey("idFichero")> Public Overridable Property ficheros As ficheros
    ''' <summary>
    ''' This is the inverse of recibos.remesas through recibos.idRemesa. It starts empty, so a new
    ''' remittance has no receipts until some are added.
    ''' </summary>
    <InverseProperty("remesas")> Public Overridable Property recibos As ICollection(Of recibos) = New HashSet(Of recibos)
End Class
