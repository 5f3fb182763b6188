Partial Public Class departamentoscontactocompanias
    ''' <summary>
    ''' Primary key; the row holds a department name with its email and phone.
    ''' </summary>
    <Key> Public Property idDepartamentoContacto As Integer
    Public Property Departamento As String
    Public Property Email As String
    Public Property Telefono As String
End Class
