Partial Public Class departamentos
    <Key> Public Property idDepartamentos As Integer
    Public Overridable Property departamentosmiembros As ICollection(Of departamentosmiembros) = New HashSet(Of departamentosmiembros)
End Class
