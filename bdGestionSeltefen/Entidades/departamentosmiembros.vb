Partial Public Class departamentosmiembros
    ''' <summary>
    ''' Primary key; each row links one user to one department, and both keys are required.
    ''' </summary>
    <Key> Public Property idDepartamentoMiembro As Integer
    Public Property idDepartamento As Integer
    Public Property idUsuario As Integer
    ''' <summary>
    ''' idPuesto is optional and points into enumeraciones, so a member's position is an enumeration
    ''' value.
    ''' </summary>
    Public Property idPuesto As Integer?
    <ForeignKey("idDepartamento")> Public Overridable Property departamentos As departamentos
    <ForeignKey("idUsuario")> Public Overridable Property usuarios As usuarios
    <ForeignKey("idPuesto")> Public Overridable Property enumeraciones As enumeraciones
End Class
