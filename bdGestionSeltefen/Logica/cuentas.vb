Partial Public Class cuentas
    ' Digits of a final (postable) account; shorter numbers are the groups of the chart of accounts (levels 1 to 4).
    Public Shared Property LongitudCuentaFinal As Integer = 8
    <NotMapped> Public Property ApuntesTemporales As List(Of apuntes)

    ' Balances (Debe - Haber) from the entries: of the account, or for a group of the year's final accounts under its number.
    <NotMapped> Public ReadOnly Property TotalSaldo As Decimal
        Get
            Return ApuntesDelSaldo().Sum(Function(a) a.Debe - a.Haber)
        End Get
    End Property

    ' Without the year's closing entries (tipos de asiento CIERRE and REGULARIZACION).
    <NotMapped> Public ReadOnly Property TotalSaldoAntesCierre As Decimal
        Get
            Return ApuntesDelSaldo().Where(Function(a) a.asientos.Tipo <> tiposasientos.Cierre AndAlso a.asientos.Tipo <> tiposasientos.Regularizacion).Sum(Function(a) a.Debe - a.Haber)
        End Get
    End Property

    <NotMapped> Public ReadOnly Property TotalPresupuestado As Decimal
        Get
            Return PresupuestoEnero + PresupuestoFebrero + PresupuestoMarzo + PresupuestoAbril + PresupuestoMayo + PresupuestoJunio +
                PresupuestoJulio + PresupuestoAgosto + PresupuestoSeptiembre + PresupuestoOctubre + PresupuestoNoviembre + PresupuestoDiciembre
        End Get
    End Property

    Private Function ApuntesDelSaldo() As IEnumerable(Of apuntes)
        If EsCuentaFinal OrElse ejercicioscontables Is Nothing Then Return apuntes
        Return ejercicioscontables.cuentas.Where(Function(c) c.EsCuentaFinal AndAlso c.NumeroCuenta IsNot Nothing AndAlso c.NumeroCuenta.StartsWith(NumeroCuenta)).SelectMany(Function(c) c.apuntes)
    End Function

    Public Shared Function ListadoGruposCuentas() As IEnumerable
        Return New List(Of Integer) From {1, 2, 3, 4, LongitudCuentaFinal}
    End Function

    ' Creates the account in the year (and saves it, so its idCuenta can be used at once). Tipo is a free label
    ' such as "AGENTE". An account that already exists in the year is returned as it is.
    Public Shared Function CreaCuenta(bd As gestionseltefenEntities, idEjercicio As Integer, NumeroCuenta As String, Denominacion As String, Tipo As String) As cuentas
        If String.IsNullOrWhiteSpace(NumeroCuenta) Then Throw New ArgumentException("La cuenta no tiene número.")
        Dim c = bd.cuentas.FirstOrDefault(Function(x) x.idEjercicio = idEjercicio AndAlso x.NumeroCuenta = NumeroCuenta)
        If c IsNot Nothing Then Return c
        c = New cuentas With {.idEjercicio = idEjercicio, .NumeroCuenta = NumeroCuenta, .Denominacion = Denominacion, .Tipo = Tipo,
            .EsCuentaFinal = NumeroCuenta.Length >= LongitudCuentaFinal}
        bd.cuentas.AddObject(c)
        bd.SaveChanges()
        Return c
    End Function

    ' Loads the account's entries by date into ApuntesTemporales with the running balance in Saldo.
    ' IncluyeCierre False leaves out the year's closing entries (tipos de asiento CIERRE and REGULARIZACION).
    Public Sub RellenaApuntesTemporales(IncluyeCierre As Boolean)
        Dim lista = apuntes.OrderBy(Function(a) a.asientos.Fecha).ThenBy(Function(a) a.asientos.NumeroAsiento).ThenBy(Function(a) a.idApunte).ToList()
        If Not IncluyeCierre Then lista = lista.Where(Function(a) a.asientos.Tipo <> tiposasientos.Cierre AndAlso a.asientos.Tipo <> tiposasientos.Regularizacion).ToList()
        Dim saldo As Decimal = 0
        For Each a In lista
            saldo += CDec(a.Debe) - CDec(a.Haber)
            a.Saldo = saldo
        Next
        ApuntesTemporales = lista
    End Sub
End Class
