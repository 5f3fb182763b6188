Partial Public Class municipios
    ''' <summary>
    ''' This is a natural string key of at most ten characters. DatabaseGeneratedOption.None means
    ''' the caller must supply it on insert.
    ''' </summary>
    <Key> <StringLength(10)> <DatabaseGenerated(DatabaseGeneratedOption.None)> Public Property CodigoMunicipio As String
    ''' <summary>
    ''' It has the same ten-character limit as provincias.CodigoProvincia, the key it points to.
    ''' </summary>
    <StringLength(10)> Public Property CodigoProvincia As String
    Public Property Nombre As String
    <ForeignKey("CodigoProvincia")> Public Overridable Property provincias As provincias
End Class
