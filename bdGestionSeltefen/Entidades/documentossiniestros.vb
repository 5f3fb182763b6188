Partial Public Class documentossiniestros
    <Key> Public Property idDocumento As Integer
    ''' <summary>
    ''' Fichero holds the file's bytes in this row itself rather than in ficheros.
    ''' </summary>
    Public Property Fichero As Byte()
    Public Property NombreFichero As String
    Public Property descripcion As String
End Class
