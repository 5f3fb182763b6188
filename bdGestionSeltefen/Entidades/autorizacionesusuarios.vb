Partial Public Class autorizacionesusuarios
    ''' <summary>
    ''' Joins a user to a permission through idPermiso and idUsuario, each with its own navigation
    ''' property; the seven Boolean flags are set independently of one another.
    ''' </summary>
    <Key> Public Property idAutorizacionUsuario As Integer
    Public Property idPermiso As Integer
    Public Property idUsuario As Integer
    Public Property PermitirConsultas As Boolean
    Public Property PermitirNuevos As Boolean
    Public Property PermitirModificaciones As Boolean
    Public Property PermitirEliminaciones As Boolean
    Public Property PermitirExportar As Boolean
    Public Property PermitirImpresiones As Boolean
    Public Property OtrosPermisos As Boolean
    <ForeignKey("idPermiso")> Public Overridable Property permisos As permisos
    <ForeignKey("idUsuario")> Public Overridable Property usuarios As usuarios
End Class
