Partial Public Class codigospostales
    <Key> Public Property idCodigoPostal As Integer
    ''' <summary>
    ''' This is the foreign key to municipios, read through the navigation below, and is limited to
    ''' 10 characters.
    ''' </summary>
    <StringLength(10)> Public Property CodigoMunicipio As String
    Public Property CodigoPostal As String
    Public Property DescripcionAdicional As String
    <ForeignKey("CodigoMunicipio")> Public Overridable Property municipios As municipios
End Class
