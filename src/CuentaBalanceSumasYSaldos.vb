''' <summary>
''' Holds one account's debit and credit totals for a trial balance: one pair for the main figures,
''' one pair for each of T1 to T4, and one accumulated pair. Each Saldo property is computed on
''' every read as debit minus credit, rounded to two decimals. No balance is stored, so a change to
''' any Debe or Haber value shows up at once in its matching balance.
''' </summary>
Public Class CuentaBalanceSumasYSaldos
    Property Cuenta As String
    Property Denominacion As String
    Property Debe As Double
    Property Haber As Double
    ''' <summary>
    ''' Rounding uses AwayFromZero, so halves move away from zero rather than to the even digit. For
    ''' example, Debe 10.125 and Haber 0 gives 10.13, not 10.12. Debe 0 and Haber 10.125 gives
    ''' -10.13. The other five balances follow the same rule.
    ''' </summary>
    ReadOnly Property Saldo As Double
        Get
            Dim s = Me.Debe - Me.Haber
            Return Math.Round(s, 2, MidpointRounding.AwayFromZero)
        End Get
    End Property
    Property DebeT1 As Double
    Property HaberT1 As Double
    ReadOnly Property SaldoT1 As Double
        Get
            Dim s = Me.DebeT1 - Me.HaberT1
            Return Math.Round(s, 2, MidpointRounding.AwayFromZero)
        End Get
    End Property
    Property DebeT2 As Double
    Property HaberT2 As Double
    ReadOnly Property SaldoT2 As Double
        Get
            Dim s = Me.DebeT2 - Me.HaberT2
            Return Math.Round(s, 2, MidpointRounding.AwayFromZero)
        End Get
    End Property
    Property DebeT3 As Double
    Property HaberT3 As Double
    ReadOnly Property SaldoT3 As Double
        Get
            Dim s = Me.DebeT3 - Me.HaberT3
            Return Math.Round(s, 2, MidpointRounding.AwayFromZero)
        End Get
    End Property
    Property DebeT4 As Double
    Property HaberT4 As Double
    ReadOnly Property SaldoT4 As Double
        Get
            Dim s = Me.DebeT4 - Me.HaberT4
            Return Math.Round(s, 2, MidpointRounding.AwayFromZero)
        End Get
    End Property
    Property DebeAcumulado As Double
    Property HaberAcumulado As Double
    ReadOnly Property SaldoAcumulado As Double
        Get
            Dim s = Me.DebeAcumulado - Me.HaberAcumulado
            Return Math.Round(s, 2, MidpointRounding.AwayFromZero)
        End Get
    End Property
End Class
