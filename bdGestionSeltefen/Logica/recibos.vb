Imports System.ComponentModel

Partial Public Class recibos
    Implements INotifyPropertyChanged
    Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

    ' Shows the sub-agent after the code set or cleared it.
    Public Sub RefrescaNombreSubAgente()
        RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(NameOf(idSubagente)))
        RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(NameOf(subagentes)))
    End Sub

    ' Mails the summary of an incorporation of insurers' receipts to the address in enumeraciones CONF.EMAILEIAC
    ' (nothing is sent when it is not configured).
    Public Shared Sub GeneraEmailRecibosIncorporados(Incorporados As List(Of ReciboAIncorporar), Anulados As List(Of ReciboAIncorporar), NoIncorporados As List(Of ReciboAIncorporar), Actualizados As List(Of ReciboAIncorporar), ParcialmentePagados As List(Of ReciboAIncorporar))
        Using bd = gestionseltefenEntities.NuevoContexto()
            Dim destino = bd.enumeraciones.Where(Function(x) x.Codigo = "CONF.EMAILEIAC").Select(Function(x) x.ValorAlfabetico1).FirstOrDefault()
            If String.IsNullOrEmpty(destino) Then Return
            Dim cta = bd.cuentascorreo.FirstOrDefault(Function(x) x.Codigo = Utilidades.CuentaCorreoErrores)
            Dim cuerpo As New Text.StringBuilder
            For Each g In {("Recibos incorporados", Incorporados), ("Recibos anulados", Anulados), ("Recibos actualizados", Actualizados),
                           ("Recibos pagados parcialmente en la compañía", ParcialmentePagados), ("Recibos no incorporados", NoIncorporados)}
                Dim l = If(g.Item2, New List(Of ReciboAIncorporar))
                cuerpo.AppendLine($"{g.Item1}: {l.Count}")
                For Each r In l
                    cuerpo.AppendLine($"  {r.Código_Recibo} {r.Número_Póliza} {r.Tomador} {r.Total_Recibo:N2}{If(String.IsNullOrEmpty(r.Mensaje), "", ": " & r.Mensaje)}")
                Next
            Next
            correos.GeneraRegistroCorreo(bd, "Incorporación de recibos de compañías", cuerpo.ToString(), cta, destino, "", "", Nothing, False, "", "")
        End Using
    End Sub

    Public Function AListadoBajas() As ListadoBajas
        Dim p = polizassg
        Dim t = p?.Tomador
        Return New ListadoBajas With {.CodigoRecibo = CodigoRecibo, .NumeroPoliza = p?.NumeroPoliza, .Compania = p?.companias?.Nombre, .Ramo = p?.ramos?.Descripcion,
            .Tomador = t?.RazonSocial, .CIFTomador = t?.CIF, .Telefono1 = t?.Telefono1, .Telefono2 = t?.Telefono2, .Email = t?.Email, .Matricula = p?.Matricula,
            .Agente = agentes?.Nombre, .FechaEfecto = FechaEfecto, .FechaVencimiento = FechaVencimiento, .FechaBaja = If(FechaBaja, p?.FechaBaja), .CausaBaja = CausaBaja,
            .TotalRecibo = TotalRecibo}
    End Function

    ' Nightly job (ProcesosYListados.EstableceFechaPagoRecibosAG; the receipt screen leaves these payment dates to it):
    ' each receipt paid to the agent (TIPP.AG) that is billed, live, due (FechaEfecto up to today), still without payment
    ' date and without an entry applied passes from the insurer's receipts to collect to its agent: one entry, Debe the
    ' agent's CuentaContableR / Haber 4400+cía for the total, applied to the receipt (aplicacionesasientos Recibos), and the
    ' receipt gets the payment date. The agents' remittance (ucRemesaRecibosAgentes) later credits CuentaContableR against
    ' the bank. Receipts whose agent has no CuentaContableR wait for it. Returns the number of entries.
    Public Shared Function ContabilizaRecibosPagoAG() As Integer
        Using bd = gestionseltefenEntities.NuevoContexto()
            Dim idAG = bd.enumeraciones.First(Function(x) x.Codigo = "TIPP.AG").idEnumeracion
            Dim ahora = Utilidades.AhoraMysql(bd), hoy = ahora.Date
            Dim tipo = CInt(Enums.TipoAplicacionAsientoEnum.Recibos)
            Dim recs = bd.recibos.Where(Function(x) x.idTipoPago = idAG AndAlso x.FechaFacturacion.HasValue AndAlso Not x.FechaBaja.HasValue AndAlso Not x.FechaPago.HasValue AndAlso
                x.FechaEfecto <= hoy AndAlso Not String.IsNullOrEmpty(x.agentes.CuentaContableR) AndAlso
                Not bd.aplicacionesasientos.Any(Function(a) a.Tipo = tipo AndAlso a.idAplicacion = x.idRecibo)).OrderBy(Function(x) x.idRecibo).ToList()
            If recs.Count = 0 Then Return 0
            Dim ej = ejercicioscontables.AbreEjercicio(bd, hoy)
            Dim idConcepto = bd.conceptosapuntes.First(Function(x) x.Codigo = "001").idConcepto
            Dim numgen = asientos.AbreGeneracion(bd)
            For Each r In recs
                Dim ag = r.agentes, cia = r.polizassg.companias
                Dim ctaAgente = cuentas.CreaCuenta(bd, ej.idEjercicio, ag.CuentaContableR, ag.Nombre, "")
                Dim cta4400 = asientos.CuentaCompania(bd, ej.idEjercicio, "4400", cia?.Codigo, cia?.Nombre)
                Dim total = asientos.Redondea(r.TotalRecibo.GetValueOrDefault())
                Dim a = asientos.Nuevo(bd, ej.idEjercicio, hoy)
                Dim texto = $"RECIBO {r.CodigoRecibo} PAGO AGENTE {ag.Nombre}"
                a.Apunta(ctaAgente, total, 0D, texto, idConcepto, r.CodigoRecibo)
                a.Apunta(cta4400, 0D, total, texto, idConcepto, r.CodigoRecibo)
                a.Importe = total
                a.AplicaARecibo(bd, r.idRecibo)
                r.FechaPago = ahora
                bd.SaveChanges()
            Next
            asientos.CierraGeneracion(bd, numgen)
            Return recs.Count
        End Using
    End Function

    ' E8 (ucGeneraApuntesContado): each chosen cash receipt that is billed (E1 bills it), still without payment date and
    ' without an entry applied passes from the insurer's receipts to collect to the account of the policyholder who paid
    ' it (entidades.CuentaContable, which the receipt screen demands for TIPP.PE): one entry, Debe that account / Haber
    ' 4400+cía for the total, applied to the receipt, and the receipt gets the payment date, which takes it off the list.
    ' The others are left as they are. Dated today in the open fiscal year, as the billing's. Returns the number of entries.
    Public Shared Function ContabilizaRecibosContado(bd As gestionseltefenEntities, idsRecibos As List(Of Integer)) As Integer
        Dim ahora = Utilidades.AhoraMysql(bd), hoy = ahora.Date
        Dim ej = bd.ejercicioscontables.FirstOrDefault(Function(x) x.FechaInicio <= hoy AndAlso x.FechaFin >= hoy AndAlso Not x.FechaCierre.HasValue)
        If ej Is Nothing Then Throw New InvalidOperationException("No existe ningún ejercicio contable abierto para la fecha " & hoy.ToShortDateString)
        Dim tipo = CInt(Enums.TipoAplicacionAsientoEnum.Recibos)
        Dim recs = bd.recibos.Where(Function(x) idsRecibos.Contains(x.idRecibo) AndAlso x.FechaFacturacion.HasValue AndAlso Not x.FechaPago.HasValue AndAlso
            Not bd.aplicacionesasientos.Any(Function(a) a.Tipo = tipo AndAlso a.idAplicacion = x.idRecibo)).OrderBy(Function(x) x.idRecibo).ToList().
            Where(Function(x) Not String.IsNullOrEmpty(x.polizassg.Tomador?.CuentaContable)).ToList()
        If recs.Count = 0 Then Return 0
        Dim idConcepto = bd.conceptosapuntes.First(Function(x) x.Codigo = "001").idConcepto
        Dim numgen = asientos.AbreGeneracion(bd)
        For Each r In recs
            Dim t = r.polizassg.Tomador, cia = r.polizassg.companias
            Dim ctaTomador = cuentas.CreaCuenta(bd, ej.idEjercicio, t.CuentaContable, t.RazonSocial, "")
            Dim cta4400 = asientos.CuentaCompania(bd, ej.idEjercicio, "4400", cia?.Codigo, cia?.Nombre)
            Dim total = asientos.Redondea(r.TotalRecibo.GetValueOrDefault())
            Dim a = asientos.Nuevo(bd, ej.idEjercicio, hoy)
            Dim texto = $"RECIBO {r.CodigoRecibo} COBRO CONTADO {t.RazonSocial}"
            a.Apunta(ctaTomador, total, 0D, texto, idConcepto, r.CodigoRecibo)
            a.Apunta(cta4400, 0D, total, texto, idConcepto, r.CodigoRecibo)
            a.Importe = total
            a.AplicaARecibo(bd, r.idRecibo)
            r.FechaPago = ahora
            bd.SaveChanges()
        Next
        asientos.CierraGeneracion(bd, numgen)
        Return recs.Count
    End Function

    ' The insurers' receipt files: their layouts (per insurer, and the EIAC receipt record) are not in this program.
    Public Shared Function ImportaRecibosFicsCias(bd As gestionseltefenEntities, ficheros As List(Of ficheroscompanias), criterioPeriodo As String, SoloNoProcesados As Boolean, IncluyeAnulados As Boolean, IncluyePagados As Boolean, ByRef duplicados As List(Of String), ByRef anulados As List(Of String), Optional Poliza As polizassg = Nothing) As List(Of ReciboAIncorporar)
        Throw New NotSupportedException("No se pueden leer los ficheros de recibos de las compañías: su formato (el de cada compañía y el registro de recibos EIAC) no está en este programa; lo leían las librerías ProcesosEIAC, que no se incluyen.")
    End Function

    ' Saving the rows read from those files needs what the EIAC receipt record carries beyond ReciboAIncorporar (premiums,
    ' taxes, commissions), which is not in this program either.
    Public Shared Sub GuardaRecibosEIAC(bd As gestionseltefenEntities, nuevos As List(Of ReciboAIncorporar), anulados As List(Of String), actualizados As List(Of ReciboAIncorporar), parcialmentePagados As List(Of ReciboAIncorporar), GeneraAsientos As Boolean, ficheros As List(Of ficheroscompanias), comisiones As List(Of comisionescompanias), comisionesAgentes As List(Of comisionesagentes), periodicidades As List(Of enumeraciones))
        Throw New NotSupportedException("No se pueden incorporar recibos EIAC: faltan el registro de recibos EIAC y la forma de pasarlo a recibos (primas, impuestos, comisiones y asientos), que estaban en las librerías ProcesosEIAC, no incluidas.")
    End Sub
End Class
