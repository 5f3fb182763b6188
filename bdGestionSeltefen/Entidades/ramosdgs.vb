Partial Public Class ramosdgs
    <Key> Public Property idRamoDGS As Integer
    Public Property Clave As String
    Public Property Descripcion As String
    ''' <summary>
    ''' Without InverseProperty, Entity Framework pairs this set with ramosdgscompania by
    ''' convention. It starts empty.
    ''' </summary>
    Public Overridable Property ramosdgscompania As ICollection(Of ramosdgscompania) = New HashSet(Of ramosdgscompania)
End Class
