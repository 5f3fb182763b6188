Partial Public Class planeslineas
    <Key> Public Property idPlanLineas As Integer
    Public Property planLinea As String
    Public Property Descripcion As String
    Public Property idGrupo As Integer?
    ''' <summary>
    ''' idGrupo points into enumeraciones. When idGrupo is Nothing, the row has no group link.
    ''' </summary>
    <ForeignKey("idGrupo")> Public Overridable Property enumeraciones As enumeraciones
End Class
