Partial Public Class expedientesagentes
    <Key> Public Property idExpediente As Integer
    Public Property Descripcion As String
    Public Property Fecha As Date
    ''' <summary>
    ''' The user is required and the file optional, so ficheros may be Nothing.
    ''' </summary>
    Public Property idUsuario As Integer
    Public Property idFichero As Integer?
    <ForeignKey("idFichero")> Public Overridable Property ficheros As ficheros
    <ForeignKey("idUsuario")> Public Overridable Property usuarios As usuarios
End Class
