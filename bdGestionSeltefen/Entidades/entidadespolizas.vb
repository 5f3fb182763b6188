Partial Public Class entidadespolizas
    ''' <summary>
    ''' Primary key. Each row joins one entity to one policy, with separate role flags, several of
    ''' which may be True together.
    ''' </summary>
    <Key> Public Property idEntidadPoliza As Integer
    Public Property Email As String
    Public Property EsConductorHabitual As Boolean
    Public Property EsConductorOcasional As Boolean
    Public Property EsPagador As Boolean
    Public Property EsPropietario As Boolean
    Public Property EsTomador As Boolean
    ''' <summary>
    ''' idDireccion is nullable, so a row may have no address of its own and direcciones is then
    ''' Nothing.
    ''' </summary>
    Public Property idDireccion As Integer?
    Public Property idEntidad As Integer
    Public Property idPoliza As Integer
    Public Property Observaciones As String
    Public Property Telefono1 As String
    Public Property Telefono2 As String
    <ForeignKey("idDireccion")> Public Overridable Property direcciones As direcciones
    <ForeignKey("idEntidad")> Public Overridable Property entidades As entidades
    <ForeignKey("idPoliza")> Public Overridable Property polizassg As polizassg
End Class
