Partial Public Class cuentascorreo
    ''' <summary>
    ''' Primary key, referenced by correos.idcuenta.
    ''' </summary>
    <Key> Public Property idCuentaCorreo As Integer
    Public Property Codigo As String
    Public Property Descripcion As String
    Public Property Email As String
    Public Property Servidor As String
    ''' <summary>
    ''' Puerto is nullable, so an account may leave the port unset.
    ''' </summary>
    Public Property Puerto As Integer?
    Public Property Usuario As String
    Public Property Contrasenna As String
    Public Property UsaSSL As Boolean
End Class
