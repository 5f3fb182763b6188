Partial Public Class empresascontables
    <Key> Public Property idEmpresaContable As Integer
    ''' <summary>
    ''' FechaBaja is nullable; Nothing means no withdrawal date is recorded.
    ''' </summary>
    Public Property FechaBaja As Date?
    Public Property EmpresaContable As String
End Class
