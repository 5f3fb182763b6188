Partial Public Class usuarios
    <Key> Public Property idUsuario As Integer
    Public Property Usuario As String
    Public Property Nombre As String
    Public Property email As String
    Public Property SHA1Passwd As String
    Public Property FechaBaja As Date?
    Public Property idGrupobd As Integer
    Public Property idTema As Integer?
    ''' <summary>
    ''' New instances start at 1, and rows loaded from the database take their stored value.
    ''' </summary>
    Public Property Escala As Double = 1
    ''' <summary>
    ''' idTema is nullable, so this navigation is Nothing when it has no value.
    ''' </summary>
    <ForeignKey("idTema")> Public Overridable Property enumeraciones As enumeraciones
    <ForeignKey("idGrupobd")> Public Overridable Property gruposusuarios As gruposusuarios
End Class
