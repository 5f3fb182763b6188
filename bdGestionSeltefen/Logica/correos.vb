' Mails are queued as correos rows; an outside mailer sends them and stamps FechaEnvio.
Partial Public Class correos
    ''' <summary>
    ''' Fills the row from the arguments. With no account, idcuenta stays Nothing. An empty or
    ''' Nothing Remitente falls back to the account's Email, which is Nothing when there is no
    ''' account either. FicheroAdjunto copies the file's NombreFichero, or stays Nothing when the id
    ''' matches no ficheros row.
    ''' </summary>
    Public Shared Function GeneraRegistroCorreo(bd As gestionseltefenEntities, Asunto As String, Cuerpo As String, CuentaCorreo As cuentascorreo, Destinatario As String, CC As String, CCO As String, idFicheroAdjunto As Integer?, EsHTML As Boolean, DireccionRespuesta As String, Remitente As String, Optional idAplicacion As Integer? = Nothing, Optional CodigoAplicacion As String = Nothing) As Integer?
        Dim c As New correos With {
            .idcuenta = If(CuentaCorreo Is Nothing, CType(Nothing, Integer?), CuentaCorreo.idCuentaCorreo),
            .Remitente = If(String.IsNullOrEmpty(Remitente), CuentaCorreo?.Email, Remitente),
            .DireccionRespuesta = DireccionRespuesta, .Destinatario = Destinatario, .CC = CC, .CCO = CCO,
            .Asunto = Asunto, .Cuerpo = Cuerpo, .CuerpoHTML = EsHTML, .idFicheroAdjunto = idFicheroAdjunto,
            .FicheroAdjunto = If(idFicheroAdjunto.HasValue, bd.ficheros.Where(Function(f) f.idFichero = idFicheroAdjunto.Value).Select(Function(f) f.NombreFichero).FirstOrDefault(), Nothing),
            .idAplicacion = idAplicacion, .CodigoAplicacion = CodigoAplicacion, .FechaCreacion = Utilidades.AhoraMysql(bd)}
        bd.correos.AddObject(c)
        ' Saving at once lets the database assign idCorreo, which is what the caller gets back.
        bd.SaveChanges()
        Return c.idCorreo
    End Function

    Public Shared Sub GeneraRegistroCorreoConAdjunto(bd As gestionseltefenEntities, Asunto As String, CuerpoHTML As String, CuentaCorreo As cuentascorreo, Adjunto As Byte(), NombreAdjunto As String, DescripcionAdjunto As String, Destinatario As String, CC As String, CCO As String, EsHTML As Boolean, DireccionRespuesta As String, idAplicacion As Integer, CodigoAplicacion As String)
        Dim idFichero As Integer? = Nothing
        ' With no bytes, no ficheros row is made and the mail is queued without an attachment.
        If Adjunto IsNot Nothing Then
            Dim f As New ficheros With {.NombreFichero = NombreAdjunto, .Descripcion = DescripcionAdjunto, .Fecha = Utilidades.AhoraMysql(bd), .Fichero = Adjunto, .idAplicacion = idAplicacion}
            bd.ficheros.AddObject(f)
            ' Saved first so the file gets its idFichero. The mail row points to that id, and
            ' GeneraRegistroCorreo reads the file's name by it.
            bd.SaveChanges()
            idFichero = f.idFichero
        End If
        ' An empty Remitente makes the account's Email the sender.
        GeneraRegistroCorreo(bd, Asunto, CuerpoHTML, CuentaCorreo, Destinatario, CC, CCO, idFichero, True, DireccionRespuesta, "", idAplicacion, CodigoAplicacion)
    End Sub
End Class
