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

    ' Nightly job (ProcesosYListados.EstableceFechaPagoRecibosAG): each receipt paid to the agent (TIPP.AG) that is billed,
    ' live, due (FechaEfecto up to today), still without payment date and without an entry applied passes from the
    ' insurer's receipts to collect to its agent: one entry, Debe the agent's CuentaContableR / Haber 4400+cía for the
    ' total, applied to the receipt (aplicacionesasientos Recibos). The receipt keeps no payment date: the agents'
    ' remittance (ucRemesaRecibosAgentes) lists only receipts without one, and later credits CuentaContableR against the
    ' bank. Receipts whose agent has no CuentaContableR wait for it. With no open year for today it throws, as the other
    ' postings do. Returns the number of entries.
    Public Shared Function ContabilizaRecibosPagoAG() As Integer
        Using bd = gestionseltefenEntities.NuevoContexto()
            Dim idAG = bd.enumeraciones.First(Function(x) x.Codigo = "TIPP.AG").idEnumeracion
            Dim hoy = Utilidades.AhoraMysql(bd).Date
            Dim tipo = CInt(Enums.TipoAplicacionAsientoEnum.Recibos)
            Dim recs = bd.recibos.Where(Function(x) x.idTipoPago = idAG AndAlso x.FechaFacturacion.HasValue AndAlso Not x.FechaBaja.HasValue AndAlso Not x.FechaPago.HasValue AndAlso
                x.FechaEfecto <= hoy AndAlso Not String.IsNullOrEmpty(x.agentes.CuentaContableR) AndAlso
                Not bd.aplicacionesasientos.Any(Function(a) a.Tipo = tipo AndAlso a.idAplicacion = x.idRecibo)).OrderBy(Function(x) x.idRecibo).ToList()
            If recs.Count = 0 Then Return 0
            Dim ej = bd.ejercicioscontables.FirstOrDefault(Function(x) x.FechaInicio <= hoy AndAlso x.FechaFin >= hoy AndAlso Not x.FechaCierre.HasValue)
            If ej Is Nothing Then Throw New Exception("No existe ningún ejercicio contable abierto para la fecha " & hoy.ToString)
            Dim idConcepto = bd.conceptosapuntes.First(Function(x) x.Codigo = "001").idConcepto
            Dim numgen = asientos.AbreGeneracion(bd)
            For Each r In recs
                Dim ag = r.agentes
                Dim ctaAgente = cuentas.CreaCuenta(bd, ej.idEjercicio, ag.CuentaContableR, ag.Nombre, "")
                ApuntaContraCompania(bd, ej.idEjercicio, hoy, r, ctaAgente, $"RECIBO {r.CodigoRecibo} PAGO AGENTE {ag.Nombre}", idConcepto)
                bd.SaveChanges()
            Next
            asientos.CierraGeneracion(bd, numgen)
            Return recs.Count
        End Using
    End Function

    ' ucGeneraApuntesContado: each chosen cash receipt that is billed (ucFacturacionRecibos bills it), still without payment date and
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
            Dim t = r.polizassg.Tomador
            Dim ctaTomador = cuentas.CreaCuenta(bd, ej.idEjercicio, t.CuentaContable, t.RazonSocial, "")
            ApuntaContraCompania(bd, ej.idEjercicio, hoy, r, ctaTomador, $"RECIBO {r.CodigoRecibo} COBRO CONTADO {t.RazonSocial}", idConcepto)
            r.FechaPago = ahora
            bd.SaveChanges()
        Next
        asientos.CierraGeneracion(bd, numgen)
        Return recs.Count
    End Function

    ' One entry dated hoy for the receipt's total: Debe cta / Haber 4400 + the receipt's insurer, applied to the receipt.
    Private Shared Sub ApuntaContraCompania(bd As gestionseltefenEntities, idEjercicio As Integer, hoy As Date, r As recibos, cta As cuentas, texto As String, idConcepto As Integer)
        Dim cia = r.polizassg.companias
        Dim cta4400 = asientos.CuentaCompania(bd, idEjercicio, "4400", cia?.Codigo, cia?.Nombre)
        Dim total = asientos.Redondea(r.TotalRecibo.GetValueOrDefault())
        Dim a = asientos.Nuevo(bd, idEjercicio, hoy)
        a.Apunta(cta, total, 0D, texto, idConcepto, r.CodigoRecibo)
        a.Apunta(cta4400, 0D, total, texto, idConcepto, r.CodigoRecibo)
        a.Importe = total
        a.AplicaARecibo(bd, r.idRecibo)
    End Sub

    ' One row per record of the files (their content, in the layout of RegistrosFicheros.CamposReciboEIAC; the processed ones
    ' left out when SoloNoProcesados) whose effect date, as yyyyMM, starts with criterioPeriodo, of Poliza when given. The
    ' code is the insurer's code / the record's number, as the receipt screen makes it. A code already in the database
    ' is not new: a cancelled record puts it in anulados, a record paid at the insurer is PagadoEnCia, other dates or
    ' total make it Actualizado. A new one is Correcto when its policy (insurer and number, latest supplement) and type
    ' are known; when the policy has a live receipt of the same effect and expiry, that one's code goes to duplicados
    ' and the row is only Corregible. New cancelled or paid records are left out unless IncluyeAnulados or IncluyePagados.
    Public Shared Function ImportaRecibosFicsCias(bd As gestionseltefenEntities, ficheros As List(Of ficheroscompanias), criterioPeriodo As String, SoloNoProcesados As Boolean, IncluyeAnulados As Boolean, IncluyePagados As Boolean, ByRef duplicados As List(Of String), ByRef anulados As List(Of String), Optional Poliza As polizassg = Nothing) As List(Of ReciboAIncorporar)
        If duplicados Is Nothing Then duplicados = New List(Of String)
        If anulados Is Nothing Then anulados = New List(Of String)
        Dim lista As New List(Of ReciboAIncorporar)
        Dim tipos = bd.enumeraciones.Where(Function(x) x.gruposenumeraciones.Grupo = "TRC").ToList()
        For Each f In ficheros
            If SoloNoProcesados AndAlso f.FechaProcesado.HasValue Then Continue For
            Dim idCia = f.idCompania
            Dim cia = bd.companias.FirstOrDefault(Function(x) x.idCompania = idCia)
            For Each linea In RegistrosFicheros.Lineas(f.Contenido)
                Dim r As New ReciboAIncorporar With {.Código_Cia = cia?.Codigo, .Fecha_Fichero = f.FechaCreacion, .Recibo = New recibos}
                Try
                    RegistrosFicheros.Asigna(r, linea, RegistrosFicheros.CamposReciboEIAC)
                Catch ex As FormatException
                    r.Mensaje = "REGISTRO MAL FORMADO: " & ex.Message
                    lista.Add(r)
                    Continue For
                End Try
                If Not String.IsNullOrEmpty(criterioPeriodo) AndAlso Not r.Fecha_Efecto.ToString("yyyyMM").StartsWith(criterioPeriodo) Then Continue For
                If Poliza IsNot Nothing AndAlso (r.Número_Póliza <> Poliza.NumeroPoliza OrElse idCia <> Poliza.idCompania) Then Continue For
                Dim codigo = cia?.Codigo & "/" & r.Código_Recibo, num = r.Número_Póliza
                r.Código_Recibo = codigo
                Dim anulado = r.Recibo.FechaBaja.HasValue
                Dim existente = bd.recibos.FirstOrDefault(Function(x) x.CodigoRecibo = codigo)
                If existente IsNot Nothing Then
                    If anulado Then
                        If Not existente.FechaBaja.HasValue Then anulados.Add(codigo)
                        r.Mensaje = If(existente.FechaBaja.HasValue, "RECIBO YA ANULADO", "RECIBO ANULADO EN LA COMPAÑÍA")
                    ElseIf r.PagadoEnCia Then
                        r.Mensaje = "RECIBO PAGADO EN LA COMPAÑÍA"
                    Else
                        r.Actualizado = existente.FechaEfecto <> r.Fecha_Efecto OrElse existente.FechaVencimiento <> r.Fecha_Vencimiento OrElse existente.TotalRecibo.GetValueOrDefault() <> r.Total_Recibo
                        r.Mensaje = If(r.Actualizado, "RECIBO ACTUALIZADO", "RECIBO YA EXISTENTE")
                    End If
                    lista.Add(r)
                    Continue For
                End If
                If (anulado AndAlso Not IncluyeAnulados) OrElse (r.PagadoEnCia AndAlso Not IncluyePagados) Then Continue For
                lista.Add(r)
                r.Poliza = bd.polizassg.Where(Function(x) x.NumeroPoliza = num AndAlso x.idCompania = idCia).OrderByDescending(Function(x) x.NumeroSuplemento).FirstOrDefault()
                If cia Is Nothing OrElse r.Poliza Is Nothing Then
                    r.Mensaje = "PÓLIZA NO EXISTE O CIA DISTINTA: " & num
                    Continue For
                End If
                If TipoDe(tipos, r.Tipo) Is Nothing Then
                    r.Mensaje = "TIPO DE RECIBO DESCONOCIDO: " & r.Tipo
                    Continue For
                End If
                Dim p = r.Poliza
                r.Tomador = If(r.Tomador, p.Tomador?.RazonSocial)
                r.Matrícula = If(r.Matrícula, p.Matricula)
                r.Ramo = If(r.Ramo, p.ramos?.Codigo)
                r.Agente = If(r.Agente, p.agentes?.Codigo)
                r.Bienes_Asegurados = If(r.Bienes_Asegurados, p.BienesAsegurados)
                Dim fe = r.Fecha_Efecto, fv = r.Fecha_Vencimiento
                Dim dups = bd.recibos.Where(Function(x) x.polizassg.NumeroPoliza = num AndAlso x.polizassg.idCompania = idCia AndAlso x.FechaEfecto = fe AndAlso x.FechaVencimiento = fv AndAlso Not x.FechaBaja.HasValue).Select(Function(x) x.CodigoRecibo).ToList()
                r.Corregible = True
                If dups.Count > 0 Then
                    duplicados.AddRange(dups.Except(duplicados).ToList())
                    r.Mensaje = "MISMO EFECTO Y VENCIMIENTO QUE " & String.Join(", ", dups)
                    Continue For
                End If
                r.Correcto = True
                r.Mensaje = "RECIBO CORRECTO"
            Next
        Next
        Return lista
    End Function

    ' The receipt type by its TRC code (E, C...) or description (Cartera...).
    Private Shared Function TipoDe(tipos As List(Of enumeraciones), tipo As String) As enumeraciones
        Return tipos.FirstOrDefault(Function(x) x.Codigo = "TRC." & tipo OrElse String.Equals(x.Descripcion, tipo, StringComparison.OrdinalIgnoreCase))
    End Function

    ' Saves what the import screens and IncorporaRecibosPatriaHispania read: the new receipts (of their policy,
    ' code insurer/number, with the record's amounts, its total as net premium when it brings none and 0 for the other
    ' amounts it lacks, and the commissions of the rate lists as ucRecibo applies them; a policy without duration gets the
    ' annual one, of periodicidades, from a receipt of a year), the cancelled codes (CABA.CIE), the updated ones (dates and
    ' amounts, as the new ones), and the ones paid at the insurer (TIPP.CIA, with payment date; when GeneraAsientos, a
    ' billed one without entry gets the entry of a receipt paid at the insurer). Stamps FechaProcesado on ficheros when
    ' they are given.
    Public Shared Sub GuardaRecibosEIAC(bd As gestionseltefenEntities, nuevos As List(Of ReciboAIncorporar), anulados As List(Of String), actualizados As List(Of ReciboAIncorporar), parcialmentePagados As List(Of ReciboAIncorporar), GeneraAsientos As Boolean, ficheros As List(Of ficheroscompanias), comisiones As List(Of comisionescompanias), comisionesAgentes As List(Of comisionesagentes), periodicidades As List(Of enumeraciones))
        Dim ahora = Utilidades.AhoraMysql(bd)
        Dim tipos = bd.enumeraciones.Where(Function(x) x.gruposenumeraciones.Grupo = "TRC").ToList()
        Dim emision = tipos.Where(Function(x) x.Codigo = "TRC.E" OrElse x.Codigo = "TRC.ES" OrElse x.Codigo = "TRC.EX").Select(Function(x) x.idEnumeracion).ToList()
        Dim idCie = bd.enumeraciones.First(Function(x) x.Codigo = "CABA.CIE").idEnumeracion
        For Each r In nuevos
            Dim idPoliza = r.Poliza.idPoliza
            Dim p = bd.polizassg.First(Function(x) x.idPoliza = idPoliza)
            Dim num = r.Código_Recibo.Substring(r.Código_Recibo.IndexOf("/"c) + 1)
            Dim rec = If(r.Recibo, New recibos)
            rec.PrimaNeta = If(rec.PrimaNeta, r.Total_Recibo)
            rec.CodigoRecibo = p.companias.Codigo & "/" & num
            rec.NumeroRecibo = num
            rec.idPoliza = p.idPoliza
            rec.NumeroSuplemento = p.NumeroSuplemento.ToString()
            rec.idAgente = p.idAgente
            rec.idSubagente = p.idSubAgente
            rec.idTipo = TipoDe(tipos, r.Tipo).idEnumeracion
            rec.idTipoPago = p.idTipoPago
            rec.FechaEfecto = r.Fecha_Efecto
            rec.FechaVencimiento = r.Fecha_Vencimiento
            rec.FechaInicio = r.Fecha_Efecto
            rec.FechaRecepcionCia = r.Fecha_Fichero
            rec.FechaModificacion = ahora
            rec.IBAN = If(r.IBAN, p.IBAN)
            rec.TotalRecibo = r.Total_Recibo
            rec.idUsuario = Utilidades.dsc?.idUsuario
            If rec.FechaBaja.HasValue Then rec.idCausaBaja = idCie
            CalculaComisiones(rec, p, p.agentes, comisiones, comisionesAgentes, emision)
            If Not p.idDuracion.HasValue AndAlso rec.FechaVencimiento >= rec.FechaEfecto.AddYears(1) Then p.idDuracion = periodicidades.FirstOrDefault(Function(x) x.Codigo = "DUR.A")?.idEnumeracion
            bd.recibos.AddObject(rec)
        Next
        For Each c In anulados
            Dim rec = bd.recibos.FirstOrDefault(Function(x) x.CodigoRecibo = c)
            If rec Is Nothing OrElse rec.FechaBaja.HasValue Then Continue For
            rec.FechaBaja = ahora
            rec.idCausaBaja = idCie
        Next
        For Each r In actualizados
            Dim c = r.Código_Recibo
            Dim rec = bd.recibos.FirstOrDefault(Function(x) x.CodigoRecibo = c)
            If rec Is Nothing Then Continue For
            rec.FechaEfecto = r.Fecha_Efecto
            rec.FechaVencimiento = r.Fecha_Vencimiento
            rec.TotalRecibo = r.Total_Recibo
            If r.Recibo IsNot Nothing Then
                rec.PrimaNeta = If(r.Recibo.PrimaNeta, r.Total_Recibo)
                rec.Consorcio = If(r.Recibo.Consorcio, 0D)
                rec.Impuesto = If(r.Recibo.Impuesto, 0D)
            End If
            rec.FechaModificacion = ahora
            CalculaComisiones(rec, rec.polizassg, rec.polizassg.agentes, comisiones, comisionesAgentes, emision)
        Next
        bd.SaveChanges()
        Dim idCia = bd.enumeraciones.First(Function(x) x.Codigo = "TIPP.CIA").idEnumeracion
        For Each r In parcialmentePagados
            Dim c = r.Código_Recibo
            Dim rec = bd.recibos.FirstOrDefault(Function(x) x.CodigoRecibo = c)
            If rec Is Nothing Then Continue For
            rec.idTipoPago = idCia
            If Not rec.FechaPago.HasValue Then rec.FechaPago = ahora
            bd.SaveChanges()
            If GeneraAsientos AndAlso rec.FechaFacturacion.HasValue AndAlso Not asientos.TieneAsientoAplicado(bd, rec.idRecibo) Then
                asientos.GeneraAsientoReciboPagadoEnCiaYaFacturado(bd, rec, ejercicioscontables.AbreEjercicio(bd, ahora.Date).idEjercicio)
            End If
        Next
        If ficheros IsNot Nothing Then
            For Each f In ficheros
                f.FechaProcesado = ahora
            Next
        End If
        bd.SaveChanges()
    End Sub

    ' The commissions of the receipt (the receipt screen's RecalculaDatosEconomicos and the imports), from the given rate
    ' lists: the insurer's rate of the line before its company-wide one, within campaign dates (emission or portfolio rate
    ' by type; without a rate, or without the insurer's list, the receipt's commission stays), and the agent's rate with
    ' company and line, with line, with company, else the agent's general conditions, by the net premium against the limit.
    ' The over-commission and the external surcharge are the broker's alone: both count in its commission but not in the
    ' agent's base. The amounts it reads are stored, 0 when the receipt has none (an import's record or the receipt screen).
    Public Shared Sub CalculaComisiones(rec As recibos, p As polizassg, agente As agentes, comisiones As List(Of comisionescompanias), comisionesAgentes As List(Of comisionesagentes), emision As List(Of Integer))
        Dim prima As Double = If(rec.PrimaNeta, 0), sobrecomision As Double = If(rec.Sobrecomision, 0), recargo As Double = If(rec.RecargoExterno, 0)
        If comisiones IsNot Nothing Then
            Dim cc = comisiones.Where(Function(x) x.idCompania = p.idCompania AndAlso (x.FechaInicioCampana Is Nothing OrElse x.FechaInicioCampana <= rec.FechaEfecto) AndAlso (x.FechaFinCampana Is Nothing OrElse x.FechaFinCampana >= rec.FechaEfecto)).ToList()
            Dim comcia = If(cc.FirstOrDefault(Function(x) x.idRamo.HasValue AndAlso x.idRamo = p.idRamo), cc.FirstOrDefault(Function(x) x.idRamo Is Nothing))
            If comcia IsNot Nothing Then
                Dim porcentaje = If(emision.Contains(rec.idTipo), comcia.PorcentajeComisionEmision, comcia.PorcentajeComisionCartera)
                rec.TotalComision = Math.Round(prima * porcentaje / 100 + sobrecomision + recargo, 2, MidpointRounding.AwayFromZero)
            End If
        End If
        Dim porcentajeAgente As Double = 0
        If agente IsNot Nothing Then
            Dim ca = comisionesAgentes.Where(Function(x) x.idAgente = agente.idAgente).ToList()
            Dim comagente = If(ca.FirstOrDefault(Function(x) x.idCompania.HasValue AndAlso x.idCompania = p.idCompania AndAlso x.idRamo.HasValue AndAlso x.idRamo = p.idRamo),
                If(ca.FirstOrDefault(Function(x) x.idCompania Is Nothing AndAlso x.idRamo.HasValue AndAlso x.idRamo = p.idRamo),
                   ca.FirstOrDefault(Function(x) x.idRamo Is Nothing AndAlso x.idCompania.HasValue AndAlso x.idCompania = p.idCompania)))
            If comagente IsNot Nothing Then
                porcentajeAgente = If(prima <= If(comagente.Limite, 0), comagente.ComisionMenorIgualLimiteEmision, comagente.ComisionMayorLimiteEmision)
            Else
                porcentajeAgente = If(prima <= If(agente.LimiteCondicionesGenerales, 0), agente.ComisionMenorIgualLimiteEmision, agente.ComisionMayorLimiteEmision)
            End If
        End If
        Dim totalComision As Double = If(rec.TotalComision, 0)
        rec.PrimaNeta = prima : rec.TotalComision = totalComision : rec.Sobrecomision = If(rec.Sobrecomision, 0D)
        rec.BonificacionORecargo = If(rec.BonificacionORecargo, 0D) : rec.Consorcio = If(rec.Consorcio, 0D) : rec.Impuesto = If(rec.Impuesto, 0D)
        rec.BaseComisionAgente = Math.Round(totalComision - sobrecomision - recargo, 2, MidpointRounding.AwayFromZero)
        rec.PorcentajeComisionAgente = porcentajeAgente
        rec.ComisionAgente = Math.Round(rec.BaseComisionAgente.Value * porcentajeAgente / 100, 2, MidpointRounding.AwayFromZero)
        rec.SeltefenComisionTotal = CDec(Math.Round(totalComision - rec.ComisionAgente.Value, 2, MidpointRounding.AwayFromZero))
        rec.LiquidoCia = CDec(Math.Round(rec.TotalRecibo.GetValueOrDefault() - totalComision, 2, MidpointRounding.AwayFromZero))
    End Sub
End Class
