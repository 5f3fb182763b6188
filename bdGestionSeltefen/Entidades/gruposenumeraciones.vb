Partial Public Class gruposenumeraciones
    <Key> Public Property idGrupoEnumeracion As Integer
    Public Property Descripcion As String
    Public Property Grupo As String
    Public Property Oculto As Boolean
    ''' <summary>
    ''' Paired with enumeraciones.gruposenumeraciones. The group's Oculto is separate from each
    ''' value's own Oculto.
    ''' </summary>
    <InverseProperty("gruposenumeraciones")> Public Overridable Property enumeraciones As ICollection(Of enumeraciones) = New HashSet(Of enumeraciones)
End Class
