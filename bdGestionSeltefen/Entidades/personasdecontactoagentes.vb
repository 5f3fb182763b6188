Partial Public Class personasdecontactoagentes
    <Key> Public Property idPersona As Integer
    ''' <summary>
    ''' This is a nullable integer with no navigation. The class holds only this column and its key.
    ''' </summary>
    Public Property idCargo As Integer?
End Class
