Partial Public Class documentospolizasagrario
    <Key> Public Property idDocumento As Integer
    Public Property Descripcion As String
    Public Property Fecha As Date
    ''' <summary>
    ''' The attaching user is required and the file optional, so a document row can exist with
    ''' ficheros set to Nothing.
    ''' </summary>
    Public Property idUsuarioAdjuntaFichero As Integer
    Public Property idFichero As Integer?
    <ForeignKey("idFichero")> Public Overridable Property ficheros As ficheros
    <ForeignKey("idUsuarioAdjuntaFichero")> Public Overridable Property usuarios As usuarios
End Class
