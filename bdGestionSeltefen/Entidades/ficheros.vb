Partial Public Class ficheros
    ''' <summary>
    ''' Primary key, used as idFichero by many classes.
    ''' </summary>
    <Key> Public Property idFichero As Integer
    Public Property idTipo As Integer?
    Public Property idAplicacion As Integer?
    Public Property idFicheroEnc As Integer?
    Public Property NombreFichero As String
    Public Property Descripcion As String
    Public Property Observaciones As String
    Public Property Fecha As Date?
    ''' <summary>
    ''' Fichero holds the content bytes in this row. When idTipo is set, it links the type to
    ''' enumeraciones.
    ''' </summary>
    Public Property Fichero As Byte()
    <ForeignKey("idTipo")> Public Overridable Property enumeraciones As enumeraciones
End Class
