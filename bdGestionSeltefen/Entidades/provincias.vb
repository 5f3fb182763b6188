Partial Public Class provincias
    ''' <summary>
    ''' This string key has at most ten characters and must be supplied by the caller, since
    ''' DatabaseGeneratedOption.None turns off generation. municipios.CodigoProvincia refers to it.
    ''' </summary>
    <Key> <StringLength(10)> <DatabaseGenerated(DatabaseGeneratedOption.None)> Public Property CodigoProvincia As String
    Public Property ComunidadAutonoma As String
    Public Property idCCAA As Integer
    Public Property Nombre As String
End Class
