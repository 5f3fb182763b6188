Partial Public Class gestionespolizassg
    <Key> Public Property idGestion As Integer
    Public Property idTipo As Integer
    Public Property idUsuario As Integer?
End Class
