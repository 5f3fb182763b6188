Partial Public Class sesiones
    <Key> Public Property idSesion As Integer
    ''' <summary>
    ''' idUsuario is required, so each session belongs to one usuarios row.
    ''' </summary>
    Public Property idUsuario As Integer
    Public Property FechaInicio As Date
    ''' <summary>
    ''' Both FechaInicio and FechaUltimaComprobacion are required.
    ''' </summary>
    Public Property FechaUltimaComprobacion As Date
    Public Property ip As String
    <ForeignKey("idUsuario")> Public Overridable Property usuarios As usuarios
End Class
