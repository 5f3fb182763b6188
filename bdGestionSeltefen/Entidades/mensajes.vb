Partial Public Class mensajes
    <Key> Public Property idMensaje As Integer
    Public Property Aplicacion As String
    Public Property Cuenta As String
    Public Property Destinatario As String
    Public Property FechaCreacion As Date
    ''' <summary>
    ''' FechaEnvio is nullable, unlike FechaCreacion, so a message can be stored without a send
    ''' date.
    ''' </summary>
    Public Property FechaEnvio As Date?
    ''' <summary>
    ''' idAplicacion and idUsuario are plain integers with no navigation, so the model sets up no
    ''' relation from them.
    ''' </summary>
    Public Property idAplicacion As Integer
    Public Property idUsuario As Integer
    Public Property Mensaje As String
    Public Property RespuestaServicio As String
End Class
