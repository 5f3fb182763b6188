' View vf_documentospolizassgextendidas: documents requested for or attached to a policy, with the policy and file data.
' Edited in a grid; the screens copy changes to documentospolizassg and ficheros themselves.
Partial Public Class vf_documentospolizassgextendidas
    <Key> Public Property idDocumento As Integer
    Public Property idPoliza As Integer
    Public Property idFichero As Integer?
    Public Property idDocumentoASolicitar As Integer?
    Public Property idUsuarioAdjuntaFichero As Integer?
    Public Property idUsuarioComprueba As Integer?
    Public Property Descripcion As String
    Public Property NombreFichero As String
    Public Property Obligatorio As Boolean
    Public Property Fecha As Date?
    Public Property FechaComprobacion As Date?
    Public Property NumeroPoliza As String
    Public Property NumeroSuplemento As Integer
    Public Property Compania As String
    Public Property Ramo As String
    Public Property Matricula As String
    Public Property Tomador As String
    Public Property CIFTomador As String
    Public Property FechaBaja As Date?
    Public Property FechaAceptacionPresupuesto As Date?
    Public Property FechaDocumentosSuplementoRevisado As Date?
    <NotMapped> Public Property Fichero_TMP As Byte()
    <NotMapped> Public Property FicheroModificado_TMP As Boolean
End Class
