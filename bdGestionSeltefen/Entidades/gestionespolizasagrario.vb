Partial Public Class gestionespolizasagrario
    <Key> Public Property idGestion As Integer
    Public Property idUsuario As Integer?
    Public Property Fecha As Date?
    Public Property idTipoGestion As Integer?
End Class
