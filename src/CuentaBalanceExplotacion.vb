''' <summary>
''' Plain data holder pairing an account's group, identifier and description with a Double amount.
''' </summary>
Public Class CuentaBalanceExplotacion
    Public Property Grupo As String
    Public Property Cuenta As String
    Public Property Denominacion As String
    Public Property Importe As Double
End Class
