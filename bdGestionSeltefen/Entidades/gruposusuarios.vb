Partial Public Class gruposusuarios
    <Key> Public Property idGrupo As Integer
    Public Property Nombre As String
    Public Property Descripcion As String
    ''' <summary>
    ''' idGrupoMenu is nullable, so a group may have no menu group.
    ''' </summary>
    Public Property idGrupoMenu As Integer?
    <ForeignKey("idGrupoMenu")> Public Overridable Property gruposmenus As gruposmenus
    ''' <summary>
    ''' Paired with usuarios.gruposusuarios.
    ''' </summary>
    <InverseProperty("gruposusuarios")> Public Overridable Property usuarios As ICollection(Of usuarios) = New HashSet(Of usuarios)
End Class
