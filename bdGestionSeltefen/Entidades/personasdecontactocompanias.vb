Partial Public Class personasdecontactocompanias
    ''' <summary>
    ''' Only the key is constrained. The other columns are free strings with no length limit or
    ''' relation declared.
    ''' </summary>
    <Key> Public Property idPersona As Integer
    Public Property Apellidos As String
    Public Property Cargo As String
    Public Property Departamento As String
    Public Property Email As String
    Public Property Nombre As String
    Public Property Telefono As String
End Class
