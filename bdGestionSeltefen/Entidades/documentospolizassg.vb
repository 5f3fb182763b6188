Partial Public Class documentospolizassg
    ''' <summary>
    ''' Primary key. All seven link keys are nullable, so a document may hang off a policy, a
    ''' receipt, an email, all of these or none, and each navigation is Nothing when its key is.
    ''' </summary>
    <Key> Public Property idDocumento As Integer
    Public Property Codigo As String
    Public Property Descripcion As String
    Public Property Fecha As Date
    Public Property FechaComprobacion As Date?
    Public Property Hash As String
    Public Property idCorreoSeltefen As Integer?
    Public Property idDocumentoASolicitar As Integer?
    Public Property idFichero As Integer?
    Public Property idPoliza As Integer?
    Public Property idRecibo As Integer?
    Public Property idUsuarioAdjuntaFichero As Integer?
    ''' <summary>
    ''' Two keys point at usuarios, so each has its own navigation: usuarios for
    ''' idUsuarioAdjuntaFichero and usuarios1 for idUsuarioComprueba.
    ''' </summary>
    Public Property idUsuarioComprueba As Integer?
    Public Property Tipo As Integer
    Public Property Obligatorio As Boolean
    Public Property NumeroSuplemento As Integer
    Public Property FechaBaja As Date?
    <ForeignKey("idPoliza")> Public Overridable Property polizassg As polizassg
    <ForeignKey("idRecibo")> Public Overridable Property recibos As recibos
    ''' <summary>
    ''' This navigation is named correos but its key is idCorreoSeltefen, so the ForeignKey
    ''' attribute, not the name, ties them together.
    ''' </summary>
    <ForeignKey("idCorreoSeltefen")> Public Overridable Property correos As correos
    <ForeignKey("idDocumentoASolicitar")> Public Overridable Property documentosasolicitar As documentosasolicitar
    <ForeignKey("idFichero")> Public Overridable Property ficheros As ficheros
    <ForeignKey("idUsuarioAdjuntaFichero")> Public Overridable Property usuarios As usuarios
    <ForeignKey("idUsuarioComprueba")> Public Overridable Property usuarios1 As usuarios
End Class
