Partial Public Class documentosasolicitar
    <Key> Public Property idDocumento As Integer
    ''' <summary>
    ''' idRamo and idTipo are both required, and idTipo points into enumeraciones.
    ''' </summary>
    Public Property idRamo As Integer
    Public Property idTipo As Integer
    Public Property Documento As String
    Public Property Obligatorio As Boolean
    ''' <summary>
    ''' FechaBaja is nullable; rows without it have no withdrawal date.
    ''' </summary>
    Public Property FechaBaja As Date?
    <ForeignKey("idRamo")> Public Overridable Property ramos As ramos
    <ForeignKey("idTipo")> Public Overridable Property enumeraciones As enumeraciones
End Class
