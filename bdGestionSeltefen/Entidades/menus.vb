Partial Public Class menus
    <Key> Public Property idMenus As Integer
    Public Property idGrupoMenu As Integer?
    ''' <summary>
    ''' idMenuPadre is a plain nullable integer. Entity Framework builds no parent and child
    ''' relation from it.
    ''' </summary>
    Public Property idMenuPadre As Integer?
    ''' <summary>
    ''' Nothing here leaves the menu tied to no permisos row. idGrupoMenu works the same way with
    ''' gruposmenus.
    ''' </summary>
    Public Property idPermiso As Integer?
    Public Property Texto As String
    Public Property Accion As String
    Public Property Orden As Integer
    Public Property MostrarEnPanel As Boolean
    <ForeignKey("idGrupoMenu")> Public Overridable Property gruposmenus As gruposmenus
    <ForeignKey("idPermiso")> Public Overridable Property permisos As permisos
End Class
