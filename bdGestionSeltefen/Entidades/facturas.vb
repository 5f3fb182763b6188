Partial Public Class facturas
    <Key> Public Property idFactura As Integer
    ''' <summary>
    ''' idEntidad is nullable, so an invoice may have no entity and entidades is then Nothing.
    ''' </summary>
    Public Property idEntidad As Integer?
    <ForeignKey("idEntidad")> Public Overridable Property entidades As entidades
End Class
