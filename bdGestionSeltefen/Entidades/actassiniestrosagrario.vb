Partial Public Class actassiniestrosagrario
    ''' <summary>
    ''' Only the key is required; Fecha and idCausa may be Nothing.
    ''' </summary>
    <Key> Public Property idActa As Integer
    Public Property Fecha As Date?
    Public Property idCausa As Integer?
End Class
