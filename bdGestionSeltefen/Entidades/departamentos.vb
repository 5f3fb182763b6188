Partial Public Class departamentos
    <Key> Public Property idDepartamentos As Integer
    Public Property Descripcion As String
    ''' <summary>
    ''' idResponsable is nullable, so a department may have no responsible user, and usuarios is
    ''' then Nothing.
    ''' </summary>
    Public Property idResponsable As Integer?
    <ForeignKey("idResponsable")> Public Overridable Property usuarios As usuarios
    ''' <summary>
    ''' Paired with departamentosmiembros.departamentos.
    ''' </summary>
    <InverseProperty("departamentos")> Public Overridable Property departamentosmiembros As ICollection(Of departamentosmiembros) = New HashSet(Of departamentosmiembros)
End Class
