Imports bdGestionSeltefen

' Values the data layer computes for the jobs (receipts, insurer payments, balances, invoice numbers), the length of a
' final account and the context of the processes that save what they read. Each test adds its own rows (random suffix).
<Collection("BD")>
Public Class CapaDatosValoresTests
    Private ReadOnly sufijo As String = Guid.NewGuid().ToString("N").Substring(0, 8)

    Public Sub New(bd As BaseDatosPrueba)
    End Sub

    Private Shared Function Id(bd As gestionseltefenEntities, codigo As String) As Integer
        Return bd.enumeraciones.First(Function(e) e.Codigo = codigo).idEnumeracion
    End Function

    Private Function NuevaCompania(bd As gestionseltefenEntities) As companias
        Dim c As New companias With {.Codigo = sufijo, .Nombre = "Compañía " & sufijo, .FechaAlta = Today}
        bd.companias.AddObject(c)
        bd.SaveChanges()
        Return c
    End Function

    ' Year 3000 + a number of the suffix, so that each test has a year of its own (other classes use fixed years below 3000).
    Private Function NuevoEjercicio(bd As gestionseltefenEntities) As ejercicioscontables
        Dim año = 3000 + Convert.ToInt32(sufijo.Substring(0, 4), 16) Mod 800
        Dim e As New ejercicioscontables With {.Descripcion = "E" & sufijo, .FechaInicio = New Date(año, 1, 1), .FechaFin = New Date(año, 12, 31), .FechaApertura = Now}
        bd.ejercicioscontables.AddObject(e)
        bd.SaveChanges()
        Return e
    End Function

    <Fact>
    Public Sub Las_cuentas_que_crea_CreaCuenta_con_ocho_digitos_son_finales()
        Using bd = gestionseltefenEntities.NuevoContexto()
            Dim e = NuevoEjercicio(bd)
            Assert.True(cuentas.CreaCuenta(bd, e.idEjercicio, "4400" & sufijo.Substring(0, 4), "Compañía", "").EsCuentaFinal)
            Assert.False(cuentas.CreaCuenta(bd, e.idEjercicio, "4400", "Grupo", "").EsCuentaFinal)
            Assert.Equal(8, cuentas.ListadoGruposCuentas().Cast(Of Integer).Last())
        End Using
    End Sub

    <Fact>
    Public Sub NuevoContextoCN_guarda_lo_que_cambian_los_procesos()
        Dim idCia As Integer
        Using bd = gestionseltefenEntities.NuevoContexto()
            idCia = NuevaCompania(bd).idCompania
        End Using
        Using bd = gestionseltefenEntities.NuevoContextoCN(False, False, Nothing, True, Nothing)
            bd.companias.First(Function(x) x.idCompania = idCia).Nombre = "Cambiada " & sufijo
            bd.SaveChanges()
        End Using
        Using bd = gestionseltefenEntities.NuevoContexto()
            Assert.Equal("Cambiada " & sufijo, bd.companias.First(Function(x) x.idCompania = idCia).Nombre)
        End Using
    End Sub

    ' The letter reprints and the agent's portfolio workbook (ProcesosYListados.CarteraAgenteYRepeticionCartas) open New gestionseltefenEntities() and query it:
    ' the letters of a type and dates with their receipt's policy, and the agent's portfolio receipts of a period.
    <Fact>
    Public Sub New_gestionseltefenEntities_consulta_las_cartas_repetidas_y_la_cartera_del_agente()
        Dim idRecibo, idAgente As Integer
        Using bd = gestionseltefenEntities.NuevoContexto()
            Dim p As New polizassg With {.NumeroPoliza = "P" & sufijo, .agentes = New agentes With {.Codigo = "A" & sufijo, .Nombre = "Agente"}, .companias = NuevaCompania(bd),
                .ramos = New ramos With {.Codigo = "R" & sufijo}, .FechaEfecto = #1/1/2030#, .FechaVencimiento = #1/1/2031#, .FechaModificacion = Now, .idTipoCobro = Id(bd, "TCO.A")}
            Dim r As New recibos With {.CodigoRecibo = "R" & sufijo, .polizassg = p, .agentes = p.agentes, .idTipo = Id(bd, "TRC.C"), .FechaEfecto = #1/1/2030#, .FechaVencimiento = #1/1/2031#,
                .FechaInicio = #1/1/2030#, .FechaModificacion = Now, .TotalRecibo = 100, .PrimaNeta = 80, .BonificacionORecargo = 0, .Consorcio = 1, .Impuesto = 5, .BaseComisionAgente = 10, .ComisionAgente = 4}
            ' The receipt screen's notes grid adds a note to the receipt's notes, which are saved with it.
            r.gestionesrecibos.Add(New gestionesrecibos With {.Fecha = #3/2/2030 10:00:00 AM#, .Tipo = TipoGestionEnum.Imperativo})
            bd.recibos.AddObject(r)
            bd.SaveChanges()
            idRecibo = r.idRecibo : idAgente = p.idAgente
        End Using
        Using gea As New gestionseltefenEntities
            Dim finicial As Date? = #3/2/2030#, ffinal As Date? = #3/3/2030#
            Dim g = (From x In gea.gestionesrecibos Where x.Fecha >= finicial AndAlso x.Fecha < ffinal AndAlso x.Tipo = TipoGestionEnum.Imperativo).ToList.Single(Function(x) x.idRecibo = idRecibo)
            Assert.Equal("P" & sufijo, g.recibos.polizassg.NumeroPoliza)
            Dim desde As Date? = #1/1/2030#, hasta As Date? = #12/31/2030#
            Dim c = (From x In gea.recibos Where x.idAgente = idAgente AndAlso (x.FechaEfecto >= desde AndAlso x.FechaEfecto <= hasta) AndAlso x.enumeraciones1.ValorNumerico1 = 1
                     Select New With {.PrimaNeta = x.PrimaNeta.Value, .ComisionAgente = x.ComisionAgente.Value}).ToList
            Assert.Equal({80.0, 4.0}, {c.Single.PrimaNeta, c.Single.ComisionAgente})
            ' The receipt, not billed, deleted from ucRecibo with its note shown, takes it.
            gea.DeleteObject(g.recibos) : gea.SaveChanges()
            Assert.False(gea.gestionesrecibos.Any(Function(x) x.idRecibo = idRecibo))
        End Using
    End Sub

    ' The remittance and the refund transfers (IBANCorrecto, saved and in the view), AXA's receipt situation (Estado,
    ' CausaBaja), the duplicate policies lists (VencimientoTexto, ImporteTexto) and the commission recalculation: the agent holds
    ' 6.00 of a commission that the agent's 40% on the total commission of 12 makes 4.80, and gives back the 1.20.
    <Fact>
    Public Sub El_recibo_calcula_IBAN_correcto_estado_causa_de_baja_claves_y_diferencia_de_comision()
        Dim idRecibo As Integer
        Using bd = gestionseltefenEntities.NuevoContexto()
            Dim cia = NuevaCompania(bd)
            Dim ramo As New ramos With {.Codigo = "R" & sufijo, .Descripcion = "Ramo"}
            Dim ag As New agentes With {.Codigo = "A" & sufijo, .Nombre = "Agente " & sufijo, .ComisionMenorIgualLimiteEmision = 10, .ComisionMayorLimiteEmision = 10}
            ag.comisionesagentes.Add(New comisionesagentes With {.companias = cia, .ramos = ramo, .Limite = 1000, .ComisionMenorIgualLimiteEmision = 40, .ComisionMayorLimiteEmision = 20})
            Dim p As New polizassg With {.NumeroPoliza = "P" & sufijo, .agentes = ag, .companias = cia, .ramos = ramo, .FechaEfecto = Today, .FechaVencimiento = Today.AddYears(1),
                .FechaIncorporacionPropuesta = Today, .FechaModificacion = Now, .idTipoCobro = Id(bd, "TCO.A")}
            Dim r As New recibos With {.CodigoRecibo = "R" & sufijo, .NumeroRecibo = "1", .polizassg = p, .agentes = ag, .idTipo = Id(bd, "TRC.E"), .FechaEfecto = Today,
                .FechaVencimiento = #3/5/2031#, .FechaInicio = Today, .FechaModificacion = Now, .TotalRecibo = 100.5, .PrimaNeta = 80, .TotalComision = 12, .ComisionAgente = 6,
                .IBAN = "ES91 2100 0418 4502 0005 1332"}
            bd.recibos.AddObject(r)
            bd.SaveChanges()
            idRecibo = r.idRecibo
            Assert.Equal("Pendiente_de_cobro", r.Estado.ToString())
            Assert.Equal({"20310305", "100.50"}, {r.VencimientoTexto, r.ImporteTexto})
            Assert.Equal(1.2D, r.DiferenciaComision)
            ' The recalculation keeps it for a settled receipt (type 3) and the agents' settlement takes it back from the agent.
            bd.regularizacionespagosagentes.AddObject(New regularizacionespagosagentes With {.idRecibo = r.idRecibo, .idAgente = ag.idAgente, .Importe = CDbl(r.DiferenciaComision), .Tipo = 3, .FechaCreacion = Now})
            bd.SaveChanges()
            Assert.Equal(-1.2, bd.ObtieneRecibosPendientesLiquidacionAgentes().Single(Function(x) x.idRecibo = r.idRecibo AndAlso x.EsRetornoComision_TMP).ImporteALiquidarAgente, 6)
        End Using
        Using bd = gestionseltefenEntities.NuevoContexto()
            Dim r = bd.recibos.First(Function(x) x.idRecibo = idRecibo)
            Assert.True(r.IBANCorrecto)
            Assert.True(bd.vf_recibosextendidos.First(Function(x) x.idRecibo = idRecibo).IBANCorrecto)
            r.FechaPago = Today
            Assert.Equal("Cobrado", r.Estado.ToString())
            r.IBAN = "ES00 2100 0418 4502 0005 1332"
            r.FechaBaja = Today
            r.idCausaBaja = Id(bd, "CABA.DUP")
            bd.SaveChanges()
        End Using
        Using bd = gestionseltefenEntities.NuevoContexto()
            Dim r = bd.recibos.First(Function(x) x.idRecibo = idRecibo)
            Assert.False(r.IBANCorrecto)
            Assert.Equal("Anulado", r.Estado.ToString())
            Assert.Equal(bd.enumeraciones.First(Function(x) x.Codigo = "CABA.DUP").Descripcion, r.CausaBaja)
        End Using
    End Sub

    ' The insurer settlements and uncollected receipts add a settlement to a new or to an open payment, and its payment
    ' pays ImportePago: the settlements plus the adjustment.
    <Fact>
    Public Sub El_pago_a_la_compania_suma_sus_liquidaciones_al_guardar()
        Dim idPago As Integer
        Using bd = gestionseltefenEntities.NuevoContexto()
            Dim cia = NuevaCompania(bd)
            Dim pc As New pagosliquidacionescias With {.idCia = cia.idCompania, .FechaCreacion = Now, .ImporteRegularizacion = 5}
            bd.pagosliquidacionescias.AddObject(pc)
            Dim lc As New liquidacionescompanias With {.idTipoLiquidacion = Id(bd, "TIPLIQ.LIQUIDACION"), .Fecha = Today, .ReferenciaHP = "*NUEVO*", .Importe = 100.25D}
            bd.liquidacionescompanias.AddObject(lc)
            lc.pagosliquidacionescias = pc
            bd.SaveChanges()
            idPago = pc.idPago
        End Using
        Using bd = gestionseltefenEntities.NuevoContexto()
            Dim pc = bd.pagosliquidacionescias.First(Function(x) x.idPago = idPago)
            Assert.Equal({100.25D, 105.25D}, {pc.ImporteLiquidaciones, CDec(pc.ImportePago)})
            Dim lc As New liquidacionescompanias With {.idTipoLiquidacion = Id(bd, "TIPLIQ.DESCOBRO"), .Fecha = Today, .ReferenciaHP = "*NUEVO*", .Importe = -50.1D}
            bd.liquidacionescompanias.AddObject(lc)
            lc.pagosliquidacionescias = pc
            bd.SaveChanges()
        End Using
        Using bd = gestionseltefenEntities.NuevoContexto()
            Dim pc = bd.pagosliquidacionescias.First(Function(x) x.idPago = idPago)
            Assert.Equal({50.15D, 55.15D}, {pc.ImporteLiquidaciones, CDec(pc.ImportePago)})
            Assert.Equal({pc.idCia, pc.idCia}, {pc.companias.id, pc.companias.idCia.Value}) ' production by agents, over-commissions
        End Using
    End Sub

    ' The year's closing takes the accounts with a balance (TotalSaldo), the reports read the balance before closing, the
    ' board's workbook the budget, and the bank reconciliation matches each line's amount (Saldo); the fiscal year's
    ' renumbering first empties the entries' numbers.
    <Fact>
    Public Sub Las_cuentas_y_los_apuntes_dan_sus_saldos()
        Dim idEjercicio As Integer
        Using bd = gestionseltefenEntities.NuevoContexto()
            Dim u As New usuarios With {.Usuario = "s" & sufijo, .SHA1Passwd = "x", .gruposusuarios = New gruposusuarios With {.Nombre = "G" & sufijo}}
            bd.usuarios.AddObject(u)
            Dim e = NuevoEjercicio(bd)
            idEjercicio = e.idEjercicio
            Dim grupo = cuentas.CreaCuenta(bd, e.idEjercicio, "600", "Compras", "")
            Dim c = cuentas.CreaCuenta(bd, e.idEjercicio, "60000001", "Compras de servicios", "")
            c.PresupuestoEnero = 10 : c.PresupuestoDiciembre = 5
            Dim banco = cuentas.CreaCuenta(bd, e.idEjercicio, "57200001", "Banco", "")
            cuentas.CreaCuenta(bd, e.idEjercicio, "4300000001", "Agente", "") ' an agent's 10-digit CuentaContableR
            For Each t In {(tiposasientos.Normal, 150D), (tiposasientos.Cierre, -150D)}
                Dim a As New asientos With {.idEjercicio = e.idEjercicio, .Fecha = e.FechaFin, .FechaIntroduccion = Now, .usuarios = u, .Tipo = t.Item1, .NumeroAsiento = t.Item1 + 1}
                a.apuntes.Add(New apuntes With {.cuentas = c, .Debe = Math.Max(t.Item2, 0), .Haber = Math.Max(-t.Item2, 0), .Concepto = "C"})
                a.apuntes.Add(New apuntes With {.cuentas = banco, .Debe = Math.Max(-t.Item2, 0), .Haber = Math.Max(t.Item2, 0), .Concepto = "C"})
                bd.asientos.AddObject(a)
            Next
            bd.SaveChanges()
            bd.ExecuteStoreCommand("UPDATE asientos SET NumeroAsiento = NULL WHERE idEjercicio = {0}", e.idEjercicio)
        End Using
        Using bd = gestionseltefenEntities.NuevoContexto()
            Dim l = bd.cuentas.Where(Function(x) x.idEjercicio = idEjercicio).ToList()
            Dim c = l.First(Function(x) x.NumeroCuenta = "60000001"), grupo = l.First(Function(x) x.NumeroCuenta = "600")
            Assert.Equal({0D, 150D, 15D}, {c.TotalSaldo, c.TotalSaldoAntesCierre, c.TotalPresupuestado})
            Assert.Equal(150D, grupo.TotalSaldoAntesCierre)
            Assert.Equal(150D, vf_cuentas.Obtiene_vf_cuentas(bd, idEjercicio, 3).First(Function(x) x.NumeroCuenta = "600").TotalSaldoAntesCierre)
            ' The year's opening reads level 8: the 8-digit accounts beside a longer one.
            Assert.Equal({"43000000", "57200001", "60000001"}, vf_cuentas.Obtiene_vf_cuentas(bd, idEjercicio, 8).Select(Function(x) x.NumeroCuenta))
            Assert.Equal({-150D, 150D}, l.First(Function(x) x.NumeroCuenta = "57200001").apuntes.OrderBy(Function(x) x.asientos.Tipo).Select(Function(x) x.Saldo))
        End Using
    End Sub

    ' The agents' settlements (commissions, agrarian, bonuses) number the invoice with ObtieneNumeroFactura before saving it: the next number of its series and year.
    <Fact>
    Public Sub ObtieneNumeroFactura_da_el_siguiente_numero_de_la_serie()
        Using bd = gestionseltefenEntities.NuevoContexto()
            Dim ag As New agentes With {.Codigo = "A" & sufijo, .Nombre = "Agente " & sufijo}
            Dim serie As New seriesfacturas With {.Serie = "S" & sufijo.Substring(0, 4), .Descripcion = "Serie " & sufijo}
            bd.agentes.AddObject(ag)
            bd.seriesfacturas.AddObject(serie)
            bd.SaveChanges()
            Dim numeros As New List(Of String)
            For i = 1 To 2
                Dim f As New liquidacionesagentes With {.idAgente = ag.idAgente, .idTipoLiquidacion = Id(bd, "TIPLIQ.LIQUIDACION"), .Fecha = Today, .FechaFactura = #2/1/2030#,
                    .idSerieFactura = serie.idSerieFactura}
                bd.liquidacionesagentes.AddObject(f)
                f.NumeroFactura = f.ObtieneNumeroFactura
                bd.SaveChanges()
                numeros.Add(f.NumeroFactura)
                Assert.Equal(f.NumeroFactura, f.ObtieneNumeroFactura())
            Next
            Assert.Equal({serie.Serie & "/2030/00001", serie.Serie & "/2030/00002"}, numeros)
        End Using
    End Sub
End Class
