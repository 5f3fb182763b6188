Partial Public Class modificacionespolizasagrario
    ''' <summary>
    ''' Every column besides the key is nullable, and none has a navigation property.
    ''' </summary>
    <Key> Public Property idModificacion As Integer
    Public Property Fecha As Date?
    Public Property idPlanLinea As Integer?
    Public Property idTipoModificacion As Integer?
End Class
