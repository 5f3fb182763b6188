Partial Public Class personasdecontactoentidades
    <Key> Public Property idPersona As Integer
    Public Property Email As String
    ''' <summary>
    ''' This is a nullable plain integer, and Entity Framework builds no relation from it.
    ''' </summary>
    Public Property idCargo As Integer?
    Public Property Nombre As String
    Public Property Telefono As String
End Class
