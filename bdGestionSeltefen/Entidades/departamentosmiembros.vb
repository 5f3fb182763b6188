Partial Public Class departamentosmiembros
    <Key> Public Property idDepartamentoMiembro As Integer
End Class
