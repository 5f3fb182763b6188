Partial Public Class ficherosconfiguracion
    <Key> Public Property idFicheroConfiguracion As Integer
    Public Property Codigo As String
    Public Property Configuracion As Byte()
    Public Property Descripcion As String
    ''' <summary>
    ''' Configuracion is raw bytes. idUsuario is nullable, so a row need not belong to a user.
    ''' </summary>
    Public Property idUsuario As Integer?
End Class
