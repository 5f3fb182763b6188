Partial Public Class entidadesrelacionadas
    ''' <summary>
    ''' Primary key. Both ends are entidades: entidades is reached through idEntidadPadre and
    ''' entidades1 through idEntidadHijo.
    ''' </summary>
    <Key> Public Property idEntidadRelacionada As Integer
    Public Property idEntidadHijo As Integer
    Public Property idEntidadPadre As Integer
    <ForeignKey("idEntidadPadre")> Public Overridable Property entidades As entidades
    <ForeignKey("idEntidadHijo")> Public Overridable Property entidades1 As entidades
End Class
