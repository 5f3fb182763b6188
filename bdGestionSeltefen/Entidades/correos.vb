Partial Public Class correos
    ''' <summary>
    ''' Primary key. idcuenta and idFicheroAdjunto are nullable, so a mail may have no account and
    ''' no linked ficheros row.
    ''' </summary>
    <Key> Public Property idCorreo As Integer
    Public Property idcuenta As Integer?
    Public Property Remitente As String
    Public Property DireccionRespuesta As String
    Public Property Destinatario As String
    Public Property CC As String
    Public Property CCO As String
    Public Property Asunto As String
    Public Property Cuerpo As String
    Public Property CuerpoHTML As Boolean
    Public Property idFicheroAdjunto As Integer?
    ''' <summary>
    ''' FicheroAdjunto is a string column beside idFicheroAdjunto, so a row may name an attachment
    ''' without a ficheros record.
    ''' </summary>
    Public Property FicheroAdjunto As String
    Public Property idAplicacion As Integer?
    Public Property CodigoAplicacion As String
    Public Property FechaCreacion As Date
    ''' <summary>
    ''' FechaCreacion is required, while FechaEnvio may be Nothing.
    ''' </summary>
    Public Property FechaEnvio As Date?
    <ForeignKey("idcuenta")> Public Overridable Property cuentascorreo As cuentascorreo
    <ForeignKey("idFicheroAdjunto")> Public Overridable Property ficheros As ficheros
End Class
