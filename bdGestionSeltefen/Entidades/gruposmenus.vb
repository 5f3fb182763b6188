Partial Public Class gruposmenus
    <Key> Public Property idGrupoMenu As Integer
    Public Property Descripcion As String
    ''' <summary>
    ''' Paired with menus.gruposmenus; it starts as an empty HashSet.
    ''' </summary>
    <InverseProperty("gruposmenus")> Public Overridable Property menus As ICollection(Of menus) = New HashSet(Of menus)
End Class
