Partial Public Class comisionlineacompania
    ''' <summary>
    ''' Primary key. Fecha is nullable, so a line may carry no date.
    ''' </summary>
    <Key> Public Property idComisionLineaCompania As Integer
    Public Property Comision As Decimal
    Public Property Fecha As Date?
End Class
