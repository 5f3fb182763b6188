Partial Public Class apuntes
    <Key> Public Property idApunte As Integer
    Public Property Concepto As String
    Public Property Debe As Decimal
    ''' <summary>
    ''' Not mapped: this is filled for display and never stored.
    ''' </summary>
    <NotMapped> Public Property DescripcionCuentaTmp As String
    Public Property Haber As Decimal
    Public Property idAsiento As Integer
    Public Property idConcepto As Integer
    ''' <summary>
    ''' Nothing when no bank reconciliation row is linked, and conciliacionesbancarias is then
    ''' Nothing too.
    ''' </summary>
    Public Property idConciliacion As Integer?
    Public Property idCuenta As Integer
    <NotMapped> Public Property NumeroCuentaTmp As String
    Public Property NumeroDocumento As String
    ' The line's amount, Debe - Haber (the bank reconciliation matches it against movements), unless a listing sets the
    ' running balance (cuentas.RellenaApuntesTemporales).
    Private _Saldo As Decimal?
    ''' <summary>
    ''' With nothing set, Debe 100 and Haber 40 give 60. Once a value is set it stays, even if Debe
    ''' or Haber change later.
    ''' </summary>
    <NotMapped> Public Property Saldo As Decimal
        Get
            Return If(_Saldo, Debe - Haber)
        End Get
        Set(value As Decimal)
            ' Any value, including 0, replaces the computed one from then on.
            _Saldo = value
        End Set
    End Property
    Public Property TipoDocumento As Integer
    <ForeignKey("idAsiento")> Public Overridable Property asientos As asientos
    <ForeignKey("idCuenta")> Public Overridable Property cuentas As cuentas
    <ForeignKey("idConciliacion")> Public Overridable Property conciliacionesbancarias As conciliacionesbancarias
End Class
