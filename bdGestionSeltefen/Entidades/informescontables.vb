Partial Public Class informescontables
    <Key> Public Property idInforme As Integer
    Public Property Codigo As String
    Public Property Descripcion As String
    ''' <summary>
    ''' idFichero is nullable, so a report may have no file. celdasinformescontables starts as an
    ''' empty HashSet.
    ''' </summary>
    Public Property idFichero As Integer?
    <ForeignKey("idFichero")> Public Overridable Property ficheros As ficheros
    Public Overridable Property celdasinformescontables As ICollection(Of celdasinformescontables) = New HashSet(Of celdasinformescontables)
End Class
