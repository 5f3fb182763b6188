Partial Public Class certificados
    <Key> Public Property idCertificado As Integer
    Public Property Codigo As String
    ''' <summary>
    ''' FechaCaducidad is optional, so a certificate may have none.
    ''' </summary>
    Public Property FechaCaducidad As Date?
End Class
