Imports bdGestionSeltefen

' Data-layer rules as their screens call them (an agent's portfolio change, the branch merge, the accounting of receipts
' paid at the agent, the entry types of the fiscal years and the bank returns) and the view columns that jobs' non-WPF
' code reads. Each test adds its own rows, told apart by a random suffix.
<Collection("BD")>
Public Class ReglasYVistasTests
    ''' <summary>
    ''' Per-instance suffix added to every code so this test's rows stay apart from others in the
    ''' shared database.
    ''' </summary>
    Private ReadOnly sufijo As String = Guid.NewGuid().ToString("N").Substring(0, 8)

    ''' <summary>
    ''' Takes the database fixture only so xUnit provides it.
    ''' </summary>
    Public Sub New(bd As BaseDatosPrueba)
    End Sub

    ''' <summary>
    ''' First throws if the seed lacks the code.
    ''' </summary>
    Private Shared Function Id(bd As gestionseltefenEntities, codigo As String) As Integer
        Return bd.enumeraciones.First(Function(e) e.Codigo = codigo).idEnumeracion
    End Function

    ' A policy of a new agent, insurer and branch, with one receipt of 100 (commission 20, 5 of it external surcharge).
    Private Function NuevoRecibo(bd As gestionseltefenEntities, codigo As String, tipo As String, efecto As Date, Optional ag As agentes = Nothing) As recibos
        ' Unless ag is given, each call makes a new agent whose CuentaContableR is "43"&sufijo.
        ' Insurer and branch codes carry codigo, so calls with different codes don't clash.
        Dim p As New polizassg With {.NumeroPoliza = "P" & codigo & sufijo, .agentes = If(ag, New agentes With {.Codigo = "A" & codigo & sufijo, .Nombre = "Agente", .CuentaContableR = "43" & sufijo}),
            .companias = New companias With {.Codigo = codigo & sufijo, .Nombre = "Cía", .FechaAlta = Today}, .ramos = New ramos With {.Codigo = "R" & codigo & sufijo},
            .FechaEfecto = #1/1/2024#, .FechaVencimiento = #1/1/2025#, .FechaModificacion = Now}
        ' Net premium 75 and agent commission 6 are the remaining figures the views are checked
        ' against.
        Dim r As New recibos With {.CodigoRecibo = codigo & sufijo, .NumeroRecibo = codigo, .polizassg = p, .agentes = p.agentes, .idTipo = Id(bd, tipo), .FechaEfecto = efecto,
            .FechaVencimiento = efecto.AddYears(1), .FechaInicio = efecto, .FechaImpresionTalon = efecto, .FechaModificacion = Now, .TotalRecibo = 100, .PrimaNeta = 75,
            .TotalComision = 20, .RecargoExterno = 5, .ComisionAgente = 6}
        bd.recibos.AddObject(r)
        ' Saved so the receipt and its policy, agent, insurer and branch all have keys before the
        ' caller uses them.
        bd.SaveChanges()
        Return r
    End Function

    ''' <summary>
    ''' The old agent's code is set to the text of the other policy's agent id, e.g. "812" for id
    ''' 812. The portfolio change must match by code, moving the first policy and its receipt to the
    ''' new agent and leaving the other policy alone.
    ''' </summary>
    <Fact>
    Public Sub CambiaCarteraAgente_toma_los_codigos_de_los_agentes_aunque_un_codigo_sea_el_id_de_otro()
        Dim idPol, idOtra, idNuevo As Integer, codAnt As String
        Using bd = gestionseltefenEntities.NuevoContexto()
            Dim anterior = NuevoRecibo(bd, "X", "TRC.C", Today).polizassg
            Dim otra = NuevoRecibo(bd, "O", "TRC.C", Today).polizassg
            Dim nuevo As New agentes With {.Codigo = "N" & sufijo, .Nombre = "Nuevo"}
            bd.agentes.AddObject(nuevo)
            anterior.agentes.Codigo = CStr(otra.idAgente)
            bd.SaveChanges()
            ' codAnt is read after the save, so it holds the id text written above.
            idPol = anterior.idPoliza : idOtra = otra.idPoliza : idNuevo = nuevo.idAgente : codAnt = anterior.agentes.Codigo
        End Using
        ' Runs after the context above is disposed, on committed data.
        Assert.True(agentes.CambiaCarteraAgente(codAnt, "N" & sufijo))
        Using bd = gestionseltefenEntities.NuevoContexto()
            Assert.Equal(idNuevo, bd.polizassg.First(Function(x) x.idPoliza = idPol).idAgente)
            Assert.Equal(idNuevo, bd.recibos.First(Function(x) x.idPoliza = idPol).idAgente)
            Assert.NotEqual(idNuevo, bd.polizassg.First(Function(x) x.idPoliza = idOtra).idAgente)
        End Using
    End Sub

    ''' <summary>
    ''' Commissions of the policy's agent and insurer exist for the old branch and for another one,
    ''' and a DGS mapping points at the old branch. After the merge none remain for the old or new
    ''' branch or with no branch, the other branch's stay, and the mapping points at the new one.
    ''' </summary>
    <Fact>
    Public Sub EliminarRamo_borra_las_comisiones_del_ramo_y_pasa_sus_ramos_DGS_al_nuevo()
        Dim idAnt, idNue, idOtroRamo As Integer, idDgs As Integer, idAg, idCia As Integer
        Using bd = gestionseltefenEntities.NuevoContexto()
            Dim p = NuevoRecibo(bd, "E", "TRC.C", Today).polizassg
            Dim nuevo As New ramos With {.Codigo = "RN" & sufijo}, otro As New ramos With {.Codigo = "RO" & sufijo}
            bd.ramos.AddObject(nuevo) : bd.ramos.AddObject(otro)
            For Each r In {p.ramos, otro}
                bd.comisionesagentes.AddObject(New comisionesagentes With {.idAgente = p.idAgente, .ramos = r})
                bd.comisionescompanias.AddObject(New comisionescompanias With {.companias = p.companias, .ramos = r})
            Next
            Dim dgs As New ramosdgs With {.Clave = "D" & sufijo}
            bd.ramosdgs.AddObject(dgs)
            bd.SaveChanges()
            ' p was saved inside NuevoRecibo, so p.idRamo already holds the old branch's key.
            dgs.ramosdgscompania.Add(New ramosdgscompania With {.CodigoEntidad = "C" & sufijo, .idRamoSeltefen = p.idRamo})
            bd.SaveChanges()
            idAnt = p.idRamo : idNue = nuevo.idRamo : idOtroRamo = otro.idRamo : idDgs = dgs.idRamoDGS : idAg = p.idAgente : idCia = p.idCompania
            Assert.True(ramos.EliminarRamo(bd, idAnt, idNue))
        End Using
        Using bd = gestionseltefenEntities.NuevoContexto()
            Dim ids = {idAnt, idNue}
            ' Rows with no branch count too: none may be left for this agent.
            Assert.False(bd.comisionesagentes.Any(Function(x) x.idAgente = idAg AndAlso (x.idRamo Is Nothing OrElse ids.Contains(x.idRamo.Value))))
            Assert.False(bd.comisionescompanias.Any(Function(x) x.idCompania = idCia AndAlso (x.idRamo Is Nothing OrElse ids.Contains(x.idRamo.Value))))
            Assert.True(bd.comisionesagentes.Any(Function(x) x.idRamo = idOtroRamo) AndAlso bd.comisionescompanias.Any(Function(x) x.idRamo = idOtroRamo))
            Assert.Equal(idNue, bd.ramosdgs.First(Function(x) x.idRamoDGS = idDgs).ramosdgscompania.Single().idRamoSeltefen)
        End Using
    End Sub

    ''' <summary>
    ''' Closes every open year covering today, so ContabilizaRecibosPagoAG finds none. It must then
    ''' throw a plain Exception (Assert.Throws matches the exact type) without opening a year.
    ''' </summary>
    <Fact>
    Public Sub ContabilizaRecibosPagoAG_sin_ejercicio_abierto_avisa_como_los_demas_asientos_y_no_abre_ninguno()
        Using bd = gestionseltefenEntities.NuevoContexto()
            Dim hoy = bd.AhoraMysql().Date
            Dim r = NuevoRecibo(bd, "G", "TRC.C", hoy.AddDays(-1))
            ' A receipt paid at the agent and billed today, so there is something to post.
            r.idTipoPago = Id(bd, "TIPP.AG") : r.FechaFacturacion = hoy
            Dim abiertos = bd.ejercicioscontables.Where(Function(x) x.FechaInicio <= hoy AndAlso x.FechaFin >= hoy AndAlso Not x.FechaCierre.HasValue).ToList()
            abiertos.ForEach(Sub(x) x.FechaCierre = hoy)
            bd.SaveChanges()
            Try
                Dim ex = Assert.Throws(Of Exception)(Function() recibos.ContabilizaRecibosPagoAG())
                Assert.StartsWith("No existe ningún ejercicio contable abierto", ex.Message)
                Assert.False(bd.ejercicioscontables.Any(Function(x) x.FechaInicio <= hoy AndAlso x.FechaFin >= hoy AndAlso Not x.FechaCierre.HasValue))
            Finally
                ' Reached whatever the outcome: the years are reopened and the receipt's payment
                ' type cleared, so other tests on the shared database find an open year and no
                ' pending receipt from here.
                abiertos.ForEach(Sub(x) x.FechaCierre = Nothing)
                r.idTipoPago = Nothing
                bd.SaveChanges()
            End Try
        End Using
    End Sub

    <Fact>
    Public Sub Los_tipos_de_asiento_son_los_del_ejercicio_contable_y_el_de_devueltos_de_banco_es_de_los_que_se_numeran()
        ' The entry types keyed by id; ToDictionary throws on a repeated id.
        Dim nombres = tiposasientos.ListadoTiposAsientos.Cast(Of tiposasientos)().ToDictionary(Function(t) t.idTipoAsiento, Function(t) t.Descripcion)
        Assert.StartsWith("Cierre", nombres(tiposasientos.Cierre))
        ' The bank-returns type shares its id with the one described as "Normal".
        Assert.Equal("Normal", nombres(CInt(enumeraciones.TS_SG_ASIENTOS_TIPO.devueltosBanco)))
        ' Built in memory without a context: AsientoRegularizacion must pick the closing entry
        ' from the year's entries, as the very same instance.
        Dim e As New ejercicioscontables
        Dim cierre As New asientos With {.Tipo = tiposasientos.Cierre}
        e.asientos.Add(New asientos With {.Tipo = tiposasientos.Normal}) : e.asientos.Add(cierre)
        Assert.Same(cierre, e.AsientoRegularizacion)
    End Sub

    ''' <summary>
    ''' For the portfolio receipt the view should give surcharge 5, commission on net premium 15
    ''' (the 20 of commission less the 5 of surcharge) and 80 for the insurer (the 100 total less
    ''' the 20).
    ''' </summary>
    <Fact>
    Public Sub Las_vistas_dan_recargo_externo_tipo_de_liquidacion_tipo_de_produccion_y_cifras_agrarias_sin_nulos()
        Dim idCartera, idEmision As Integer
        Using bd = gestionseltefenEntities.NuevoContexto()
            Dim c = NuevoRecibo(bd, "C", "TRC.C", #1/1/2024#)
            Dim e = NuevoRecibo(bd, "M", "TRC.E", #1/1/2027#)
            ' A paid new-business receipt with a negative agent commission is one the agents'
            ' pending settlement labels "DESCUENTO".
            e.ComisionAgente = -6 : e.FechaPago = Today
            bd.polizasagrario.AddObject(New polizasagrario With {.poliza = "AG" & sufijo, .idAgente = c.idAgente.Value, .fechaPoliza = #5/1/2024#,
                .planeslineas = New planeslineas With {.planLinea = "2024-309", .Descripcion = "Cereales " & sufijo}})
            ' Accounted in 2024 by the commission of May 2024 (the 2023 one is of another year).
            Dim contada As New polizasagrario With {.poliza = "AC" & sufijo, .idAgente = c.idAgente.Value, .fechaPoliza = #12/1/2023#, .anoContable = 2024}
            ' Each month is stored as year, month and incorporation date; May is month 5, which
            ' matches the quarter 2 expected from the view.
            For Each f In {#5/1/2024#, #2/1/2023#}
                contada.historicocomisiones.Add(New historicocomisiones With {.idCodigoAgente = c.idAgente.Value, .Ano = f.Year, .Mes = f.Month, .fechaIncorporacion = f})
            Next
            bd.polizasagrario.AddObject(contada)
            bd.SaveChanges()
            idCartera = c.idRecibo : idEmision = e.idRecibo
        End Using
        Using bd = gestionseltefenEntities.NuevoContexto()
            Dim v = bd.vf_recibosextendidos.Single(Function(x) x.idRecibo = idCartera)
            Assert.Equal({5.0, 15.0, 80.0}, {v.SeltefenRecargoExterno.Value, v.ComisionReciboPrimaNeta.Value, v.LiquidoCia})
            Assert.Equal("DESCUENTO", bd.ObtieneRecibosPendientesLiquidacionAgentes().Single(Function(x) x.idRecibo = idEmision).TipoLiquidacionAgente)
            ' c was saved first, so ordered by id its "CARTERA" (TRC.C) comes before the "EMISIÓN"
            ' of TRC.E.
            Assert.Equal({"CARTERA", "EMISIÓN"}, bd.vf_recibos_estadisticas.Where(Function(x) x.idRecibo = idCartera OrElse x.idRecibo = idEmision).
                OrderBy(Function(x) x.idRecibo).Select(Function(x) x.TipoProduccion))
            Assert.Equal(2, bd.vf_polagrextendidas.Single(Function(x) x.poliza = "AC" & sufijo).trimestreContable.Value)
            Dim a = bd.vf_polagrextendidas.Single(Function(x) x.poliza = "AG" & sufijo)
            ' The policy with no fiscal year or commission history shows year and quarter 0, its
            ' plan line's description, and 0 rather than null in every amount column.
            Assert.Equal({0, 0}, {a.anoContable.Value, a.trimestreContable.Value})
            Assert.Equal("Cereales " & sufijo, a.PlanLineaDescripcion)
            Assert.All({a.primaComercialNeta, a.primaComercial, a.comisionesComisionAgente, a.comisionesIncentivoAgente, a.porcentajeAplicado, a.aCargoTomador,
                        a.bonificacionRecargo, a.recargoPrima, a.recargoFLCCS, a.subvencionENESA, a.subvencionCCAA, a.diferencia}, Sub(x) Assert.Equal(0.0, x.Value))
        End Using
    End Sub
End Class
