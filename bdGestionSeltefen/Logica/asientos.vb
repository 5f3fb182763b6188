Partial Public Class asientos
    ' Fills the screen's helper fields from the navigations: the year's description and, for each line whose account
    ' is loaded, the account's number and name (lines still without an account keep what was typed).
    Public Sub RellenaCuentaTmp()
        EjercicioTmp = ejercicioscontables?.Descripcion
        For Each a In apuntes
            Dim c = a.cuentas
            If c Is Nothing Then Continue For
            a.NumeroCuentaTmp = c.NumeroCuenta
            a.DescripcionCuentaTmp = c.Denominacion
        Next
    End Sub

    ' After saving: the helper fields again, from what was saved.
    Public Sub RefrescaExtensiones()
        RellenaCuentaTmp()
    End Sub

    ' Entry of a billed receipt the policyholder paid at the insurer: the receipt leaves the broker's collection, so its
    ' billing is reversed as in the uncollected-receipt entries (ucDescobrosCia, ucDevolucionesACias): Debe 4190+cía for
    ' the total less the commission, Debe 7050+cía for the commission (the billing's formula, from vf_recibosextendidos),
    ' Haber 4400+cía for the total, dated today in the year idEjercicio and applied to the receipt (aplicacionesasientos
    ' of type Recibos). Refused when the receipt is not billed, already has an entry applied, or is already in a settlement
    ' with the insurer (liquidación, devolución or descobro: its billing was settled or reversed there). Saves the entry;
    ' the receipt's own fields (payment type, payment date) are the caller's.
    Public Shared Function GeneraAsientoReciboPagadoEnCiaYaFacturado(bd As gestionseltefenEntities, recibo As recibos, idEjercicio As Integer) As asientos
        If Not recibo.FechaFacturacion.HasValue Then Throw New InvalidOperationException("El recibo no está facturado, por lo que no se puede generar el asiento de descobro.")
        Dim idRecibo = recibo.idRecibo
        If TieneAsientoAplicado(bd, idRecibo) Then Throw New InvalidOperationException("Ya se generó un asiento por pago en la compañía de este recibo.")
        If bd.liquidacionescompaniasrecibos.Any(Function(x) x.idRecibo = idRecibo AndAlso (x.liquidacionescompanias.enumeraciones.Codigo = "TIPLIQ.LIQUIDACION" OrElse
                x.liquidacionescompanias.enumeraciones.Codigo = "TIPLIQ.DEVUELTO" OrElse x.liquidacionescompanias.enumeraciones.Codigo = "TIPLIQ.DESCOBRO")) Then
            Throw New InvalidOperationException("El recibo ya está en una liquidación con la compañía (liquidado, devuelto o descobrado): su facturación ya se liquidó o se anuló allí.")
        End If
        Dim v = bd.vf_recibosextendidos.First(Function(x) x.idRecibo = idRecibo)
        Dim total = Redondea(v.TotalRecibo.GetValueOrDefault())
        Dim comision = Redondea(v.ComisionReciboPrimaNeta.GetValueOrDefault() + v.SeltefenRecargoExterno.GetValueOrDefault() + v.SeltefenComisionConsorcio.GetValueOrDefault())
        Dim conceptos = bd.conceptosapuntes.Where(Function(x) x.Codigo = "007" OrElse x.Codigo = "008").ToList()
        Dim c007 = conceptos.First(Function(x) x.Codigo = "007").idConcepto, c008 = conceptos.First(Function(x) x.Codigo = "008").idConcepto
        Dim cta4190 = CuentaCompania(bd, idEjercicio, "4190", v.CodigoCia, v.Compania), cta7050 = CuentaCompania(bd, idEjercicio, "7050", v.CodigoCia, v.Compania)
        Dim cta4400 = CuentaCompania(bd, idEjercicio, "4400", v.CodigoCia, v.Compania)
        Dim numgen = AbreGeneracion(bd)
        Dim a = Nuevo(bd, idEjercicio, Utilidades.AhoraMysql(bd).Date)
        Dim texto = $"{v.Compania} (COBRADO EN CÍA) REC. {v.CodigoRecibo}"
        a.Apunta(cta4190, total - comision, 0D, texto, c007, v.CodigoRecibo)
        a.Apunta(cta7050, comision, 0D, texto, c008, v.CodigoRecibo)
        a.Apunta(cta4400, 0D, total, texto, c007, v.CodigoRecibo)
        a.Importe = total
        a.AplicaARecibo(bd, idRecibo)
        bd.SaveChanges()
        CierraGeneracion(bd, numgen)
        Return a
    End Function

    ' Whether the receipt already has an entry applied to it (aplicacionesasientos of type Recibos): its receivable
    ' (4400+cía) was already cleared by that entry.
    Friend Shared Function TieneAsientoAplicado(bd As gestionseltefenEntities, idRecibo As Integer) As Boolean
        Dim tipo = CInt(Enums.TipoAplicacionAsientoEnum.Recibos)
        Return bd.aplicacionesasientos.Any(Function(x) x.Tipo = tipo AndAlso x.idAplicacion = idRecibo)
    End Function

    Friend Sub AplicaARecibo(bd As gestionseltefenEntities, idRecibo As Integer)
        bd.aplicacionesasientos.AddObject(New aplicacionesasientos With {.asientos = Me, .Tipo = Enums.TipoAplicacionAsientoEnum.Recibos, .idAplicacion = idRecibo})
    End Sub

    ' The accounting run's number: CONT.NUMGEN raised and saved before anything is posted, as every accounting job does.
    Friend Shared Function AbreGeneracion(bd As gestionseltefenEntities) As Integer
        Dim e = bd.enumeraciones.First(Function(x) x.Codigo = "CONT.NUMGEN")
        e.ValorNumerico1 = e.ValorNumerico1.GetValueOrDefault() + 1
        bd.SaveChanges()
        Return CInt(e.ValorNumerico1.Value)
    End Function

    ' After the run is saved: stamps the registrosactualizados rows of its number, as the accounting screens do.
    Friend Shared Sub CierraGeneracion(bd As gestionseltefenEntities, numgen As Integer)
        bd.ExecuteStoreCommand("UPDATE registrosactualizados SET FechaCreacion = NOW() WHERE FechaCreacion IS NULL AND NumeroGeneracion = {0};", numgen)
    End Sub

    ' A normal entry of the session's user (Utilidades.dsc), added to the context.
    Friend Shared Function Nuevo(bd As gestionseltefenEntities, idEjercicio As Integer, fecha As Date) As asientos
        If Utilidades.dsc Is Nothing Then Throw New InvalidOperationException("No hay ningún usuario en sesión que firme el asiento.")
        Dim a As New asientos With {.Fecha = fecha, .idEjercicio = idEjercicio, .Tipo = tiposasientos.Normal, .FechaIntroduccion = Now, .idUsuario = Utilidades.dsc.idUsuario}
        bd.asientos.AddObject(a)
        Return a
    End Function

    ' A line on the account, with the receipt's code as its document (TipoDocumento 3, Recibo).
    Friend Sub Apunta(cuenta As cuentas, debe As Decimal, haber As Decimal, concepto As String, idConcepto As Integer, codigoRecibo As String)
        apuntes.Add(New apuntes With {.idCuenta = cuenta.idCuenta, .Debe = debe, .Haber = haber, .Concepto = concepto, .idConcepto = idConcepto,
            .NumeroDocumento = codigoRecibo, .TipoDocumento = 3})
    End Sub

    ' The insurer's account with the prefix (4400 receipts to collect, 7050 commissions, 4190 the insurer) in the year,
    ' created with the billing's names when missing.
    Friend Shared Function CuentaCompania(bd As gestionseltefenEntities, idEjercicio As Integer, prefijo As String, codigoCia As String, compania As String) As cuentas
        If String.IsNullOrEmpty(codigoCia) Then Throw New InvalidOperationException("El recibo no tiene compañía con código.")
        Dim nombre = If(prefijo = "4400", "RBOS A COBRAR ", If(prefijo = "7050", "COMISIONES ", "")) & compania
        Return cuentas.CreaCuenta(bd, idEjercicio, prefijo & codigoCia, nombre, "")
    End Function

    Friend Shared Function Redondea(importe As Double) As Decimal
        Return Math.Round(CDec(importe), 2, MidpointRounding.AwayFromZero)
    End Function
End Class
