Partial Public Class gestionespolizasagrario
    ''' <summary>
    ''' Primary key. Every other column is nullable, including the policy link, so polizasagrario
    ''' may be Nothing.
    ''' </summary>
    <Key> Public Property idGestion As Integer
    Public Property idUsuario As Integer?
    Public Property Fecha As Date?
    Public Property idTipoGestion As Integer?
    Public Property idPolizaAgrario As Integer?
    <ForeignKey("idPolizaAgrario")> Public Overridable Property polizasagrario As polizasagrario
End Class
