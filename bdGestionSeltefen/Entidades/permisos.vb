Partial Public Class permisos
    <Key> Public Property idPermiso As Integer
    Public Property Codigo As String
    ' The same code under the name the program also reads (the permission editor binds Codigo).
    <NotMapped> Public Property CodigoPermiso As String
        Get
            Return Codigo
        End Get
        Set(value As String)
            Codigo = value
        End Set
    End Property
    Public Property permiso As String
    Public Property Descripcion As String
    Public Property activo As Boolean = True
    Public Overridable Property autorizacionesgrupos As ICollection(Of autorizacionesgrupos) = New HashSet(Of autorizacionesgrupos)
    Public Overridable Property autorizacionesusuarios As ICollection(Of autorizacionesusuarios) = New HashSet(Of autorizacionesusuarios)
End Class
