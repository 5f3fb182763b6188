Partial Public Class cuentasceldasinformescontables
    <Key> Public Property idCuentaCelda As Integer
    Public Property Factor As Decimal
    Public Property NumeroCuenta As String
    ''' <summary>
    ''' SoloSiNegativo and SoloSiPositivo are independent Booleans, so both, one or neither may be
    ''' set.
    ''' </summary>
    Public Property SoloSiNegativo As Boolean
    Public Property SoloSiPositivo As Boolean
End Class
