Partial Public Class apuntes
    <Key> Public Property idApunte As Integer
    Public Property Concepto As String
    Public Property Debe As Decimal
    <NotMapped> Public Property DescripcionCuentaTmp As String
    Public Property Haber As Decimal
    Public Property idAsiento As Integer
    Public Property idConcepto As Integer
    Public Property idConciliacion As Integer?
    Public Property idCuenta As Integer
    <NotMapped> Public Property NumeroCuentaTmp As String
    Public Property NumeroDocumento As String
    <NotMapped> Public Property Saldo As Decimal
    Public Property TipoDocumento As Integer?
    <ForeignKey("idAsiento")> Public Overridable Property asientos As asientos
    <ForeignKey("idCuenta")> Public Overridable Property cuentas As cuentas
    <ForeignKey("idConciliacion")> Public Overridable Property conciliacionesbancarias As conciliacionesbancarias
End Class
