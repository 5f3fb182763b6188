Imports bdGestionSeltefen
Imports MySql.Data.MySqlClient

' The views (Sql/vistas.sql) over rows saved through the tables, the context's query methods and the seed (Sql/datos.sql),
' on the schema the "BD" fixture creates. Each test adds its own rows, told apart by a random suffix.
<Collection("BD")>
Public Class VistasTests
    ''' <summary>
    ''' A fresh GUID gives each test instance its own eight hex characters, so codes, numbers and
    ''' names built from it don't collide with rows left by other tests or earlier runs.
    ''' </summary>
    Private ReadOnly sufijo As String = Guid.NewGuid().ToString("N").Substring(0, 8)

    Public Sub New(bd As BaseDatosPrueba)
    End Sub

    ''' <summary>
    ''' Looks up a seeded enumeration by its code and returns its id. First throws if the seed lacks
    ''' the code, so the test fails while it is still building its rows.
    ''' </summary>
    Private Shared Function Id(bd As gestionseltefenEntities, codigo As String) As Integer
        Return bd.enumeraciones.First(Function(e) e.Codigo = codigo).idEnumeracion
    End Function

    ''' <summary>
    ''' Holds the entities NuevaCartera saves, so a test can reach the agent, insurer, policy and
    ''' policyholder and their ids. The branch is reached through Poliza.ramos.
    ''' </summary>
    Private Class Cartera
        Public Agente As agentes
        Public Compania As companias
        Public Poliza As polizassg
        Public Tomador As entidades
    End Class

    ' An agent, an insurer, a branch and a policy with its policyholder, saved through the tables.
    Private Function NuevaCartera(bd As gestionseltefenEntities) As Cartera
        Dim c As New Cartera
        ' The insurer code is "C" plus only four characters of the suffix, so with suffix ab12cd34
        ' it is Cab12. That prefix reappears in the claim reference checked later.
        c.Agente = New agentes With {.Codigo = "A" & sufijo, .Nombre = "Agente " & sufijo, .CIF = "B" & sufijo, .IRPF = 15}
        c.Compania = New companias With {.Codigo = "C" & sufijo.Substring(0, 4), .Nombre = "Compañía " & sufijo, .FechaAlta = Today}
        Dim ramo As New ramos With {.Codigo = "R" & sufijo, .Descripcion = "Ramo " & sufijo}
        ' Each field here is read back later. Telefono2 "+34 612 345 678" comes out of the
        ' receipts view as the mobile 612345678. The birth date on 1 May drives EdadTomador. The
        ' address, postal code, Telefono1 and Email go into the claim letter.
        c.Tomador = New entidades With {.RazonSocial = "Tomador " & sufijo, .CIF = "T" & sufijo, .Telefono1 = "957 000 000", .Telefono2 = "+34 612 345 678", .Email = "t@x.es", .FechaNacimiento = New Date(1980, 5, 1),
            .direcciones1 = New direcciones With {.Direccion = "Calle Mayor 1", .CodigoPostal = "14001"}}
        ' The separate statements share one line; the policy created next refers to these objects
        ' through navigation properties.
        bd.agentes.AddObject(c.Agente) : bd.companias.AddObject(c.Compania) : bd.ramos.AddObject(ramo) : bd.entidades.AddObject(c.Tomador)
        c.Poliza = New polizassg With {.NumeroPoliza = "P" & sufijo, .agentes = c.Agente, .companias = c.Compania, .ramos = ramo, .Matricula = "1234ABC",
            .FechaEfecto = New Date(2024, 1, 1), .FechaVencimiento = New Date(2025, 1, 1), .FechaIncorporacionPropuesta = New Date(2023, 12, 20), .FechaModificacion = Now,
            .idTipoCobro = Id(bd, "TCO.A")}
        bd.polizassg.AddObject(c.Poliza)
        ' The views take Tomador and CIFTomador from this link row marked EsTomador. Without it
        ' those columns would not show this policyholder.
        bd.entidadespolizas.AddObject(New entidadespolizas With {.polizassg = c.Poliza, .entidades = c.Tomador, .EsTomador = True})
        ' A single save writes every row above and fills in their generated ids.
        bd.SaveChanges()
        Return c
    End Function

    ''' <summary>
    ''' Defaults are total 100, net premium 80, total commission 20 and agent commission 10. The
    ''' receipts view reports LiquidoCia 80 and ImporteALiquidarAgente 10 from these. The CType to
    ''' Date? is needed because If(cond, New Date(...), Nothing) would type as Date and store
    ''' 1/1/0001 instead of no payment date.
    ''' </summary>
    Private Function NuevoRecibo(bd As gestionseltefenEntities, c As Cartera, codigo As String, Optional pagado As Boolean = True, Optional comision As Double = 10) As recibos
        ' The code is the given prefix plus the suffix, while NumeroRecibo is the bare prefix.
        ' Type TRC.E appears in the views as Emisión / EMISIÓN.
        Dim r As New recibos With {.CodigoRecibo = codigo & sufijo, .NumeroRecibo = codigo, .polizassg = c.Poliza, .agentes = c.Agente, .idTipo = Id(bd, "TRC.E"),
            .FechaEfecto = New Date(2024, 1, 1), .FechaVencimiento = New Date(2025, 1, 1), .FechaInicio = New Date(2024, 1, 1), .FechaImpresionTalon = New Date(2024, 1, 1),
            .FechaModificacion = Now, .TotalRecibo = 100, .PrimaNeta = 80, .TotalComision = 20, .ComisionAgente = comision, .PorcentajeComisionAgente = 50,
            .FechaPago = If(pagado, New Date(2024, 1, 10), CType(Nothing, Date?))}
        bd.recibos.AddObject(r)
        ' Saved at once so the caller can use idRecibo and attach settlements to it.
        bd.SaveChanges()
        Return r
    End Function

    ''' <summary>
    ''' Builds an insurer settlement of the given type code with one line of 80 for the receipt and
    ''' saves it. The type chosen (LIQUIDACION, DEVUELTO or DESCOBRO) decides which view dates and
    ''' lists the receipt reaches.
    ''' </summary>
    Private Shared Function LiquidaACompania(bd As gestionseltefenEntities, r As recibos, tipo As String) As liquidacionescompanias
        Dim l As New liquidacionescompanias With {.idTipoLiquidacion = Id(bd, tipo), .Fecha = Now, .ReferenciaHP = "*NUEVO*"}
        l.liquidacionescompaniasrecibos.Add(New liquidacionescompaniasrecibos With {.idRecibo = r.idRecibo, .Importe = 80})
        bd.liquidacionescompanias.AddObject(l)
        bd.SaveChanges()
        Return l
    End Function

    <Fact>
    Public Sub Cada_vista_es_una_vista_de_la_base_y_se_lee_con_su_modelo()
        Using bd = gestionseltefenEntities.NuevoContexto()
            ' Every context property whose name starts with vf_ is a view-backed set. The count of
            ' 12 is pinned, so adding or removing one means updating this number.
            Dim conjuntos = GetType(gestionseltefenEntities).GetProperties().Where(Function(p) p.Name.StartsWith("vf_")).ToList
            Assert.Equal(12, conjuntos.Count)
            Dim vistas As New List(Of String)
            Using cn As New MySqlConnection(BaseDatosPrueba.Cadena)
                cn.Open()
                ' CONVERT makes the name column read as a string. The names are lower-cased
                ' because the property names compared against them are lower-case.
                Using cmd As New MySqlCommand("SELECT CONVERT(TABLE_NAME USING utf8mb4) FROM information_schema.TABLES WHERE TABLE_SCHEMA = DATABASE() AND TABLE_TYPE = 'VIEW'", cn)
                    Using rd = cmd.ExecuteReader()
                        While rd.Read() : vistas.Add(rd.GetString(0).ToLowerInvariant) : End While
                    End Using
                End Using
            End Using
            For Each p In conjuntos
                Assert.Contains(p.Name, vistas)
                ' The property holds the context's query object for that set.
                Dim q = CType(p.GetValue(bd), IQueryable)
                ' Late-bound call (needs Option Strict Off) checks that the set maps to an entity
                ' set of the same name.
                Assert.Equal(p.Name, CType(q, Object).EntitySet.Name)
                ' Take(5) runs a real query against the view, so a model column missing from the
                ' view throws here. An empty view still passes.
                Dim filas = CType(q, IEnumerable).Cast(Of Object).Take(5).ToList
                Assert.NotNull(filas)
            Next
        End Using
    End Sub

    <Fact>
    Public Sub Un_recibo_y_su_poliza_guardados_en_las_tablas_se_ven_en_las_vistas()
        Dim idRecibo As Integer
        Using bd = gestionseltefenEntities.NuevoContexto()
            Dim c = NuevaCartera(bd)
            idRecibo = NuevoRecibo(bd, c, "R1").idRecibo
            ' The other party's plate, unique through the suffix, is the search term used to find
            ' this claim.
            Dim s As New siniestros With {.polizassg = c.Poliza, .FechaAlta = Now, .FechaModificacion = Now, .idTramitacion = Id(bd, "TIPTRA.CONVENCIONAL"), .MatriculaContrario = "Z" & sufijo}
            bd.siniestros.AddObject(s)
            ' The claim is saved before its other party is attached, as the screen does after its
            ' own save.
            bd.SaveChanges()
            ' The claim after its save: the other party typed without a street is created as ucSiniestro_DespuesGuardar does.
            s.entidades = New entidades With {.RazonSocial = "Contrario " & sufijo, .EsContrarioSiniestro = True}
            bd.entidades.AddObject(s.entidades)
            ' GuardarCambios is the context's own save. The assertion checks that it turned the
            ' navigation into the foreign key idEntidadContrario.
            bd.GuardarCambios()
            Assert.True(s.idEntidadContrario > 0)
        End Using
        ' A new context makes every check below read from the database rather than from objects
        ' cached in the first one.
        Using bd = gestionseltefenEntities.NuevoContexto()
            Dim v = bd.vf_recibosextendidos.Single(Function(x) x.idRecibo = idRecibo)
            Assert.Equal("P" & sufijo, v.NumeroPoliza)
            Assert.Equal("Tomador " & sufijo, v.Tomador)
            Assert.Equal("T" & sufijo, v.CIFTomador)
            Assert.Equal("612345678", v.TelefonoMovilValido)
            Assert.Equal("Compañía " & sufijo, v.Compania)
            Assert.Equal("A" & sufijo, v.CodigoAgente)
            Assert.Equal("Ramo " & sufijo, v.Ramo)
            Assert.Equal("Emisión", v.TipoRecibo)
            Assert.Equal(80.0, v.LiquidoCia, 6)
            Assert.Equal(10.0, v.ImporteALiquidarAgente, 6)
            Assert.Null(v.FechaLiquidacionAgente)
            Assert.Null(v.FechaLiquidacionCia)
            Dim p = bd.vf_polizasextendidas.Single(Function(x) x.NumeroPoliza = "P" & sufijo)
            Assert.Equal("Tomador " & sufijo, p.Tomador)
            ' Age is years since 1980, minus one before 1 May of the current year. On 30 April of
            ' year Y it gives Y−1981, and from 1 May on it gives Y−1980.
            Assert.Equal(Today.Year - 1980 - If(Today < New Date(Today.Year, 5, 1), 1, 0), p.EdadTomador)
            Assert.Equal(1, bd.vf_recibosextendidos_lc.Count(Function(x) x.idRecibo = idRecibo))
            Assert.Equal("EMISIÓN", bd.vf_recibos_estadisticas.Single(Function(x) x.idRecibo = idRecibo).TipoProduccion)
            ' Obtiene_ve_recibos takes a base query, a dynamic filter with @0 placeholders and
            ' their values. The next assertion shows a non-matching value yields no rows.
            Dim ve = bd.Obtiene_ve_recibos(bd.recibos.Where(Function(x) x.idRecibo = idRecibo), "Tomador.Contains(@0)", New Object() {"Tomador " & sufijo})
            Assert.Equal(idRecibo, ve.Single.idRecibo)
            Assert.Equal("Compañía " & sufijo, ve.Single.Compania)
            Assert.Empty(bd.Obtiene_ve_recibos(bd.recibos.Where(Function(x) x.idRecibo = idRecibo), "Tomador.Contains(@0)", New Object() {"nadie"}))
            ' The claims list searches its claims by these fields: the claim is found by the other party's plate, with its policy.
            Dim Valores As Object() = Nothing
            Dim Exp = tsWPF.Utilidades.Varias.GeneraExpresionBusqueda("Z" & sufijo, {"idSiniestro"}, Nothing, {"Tomador", "CIFTomador", "NumeroPoliza", "Matricula", "MatriculaContrario", "ReferenciaSeltefenHP", "ReferenciaCompania"}, Nothing, Valores, Nothing, "and")
            Dim sv = System.Linq.Dynamic.DynamicQueryable.Where(bd.vf_siniestrosextendidos, Exp, Valores).Single
            ' ReferenciaSeltefenHP is built as insurer code, "-", policy number, "-0". With suffix
            ' ab12cd34 that is Cab12-Pab12cd34-0.
            Assert.Equal({"P" & sufijo, "T" & sufijo, "C" & sufijo.Substring(0, 4) & "-P" & sufijo & "-0"}, {sv.NumeroPoliza, sv.CIFTomador, sv.ReferenciaSeltefenHP})
            ' The claim's letter merges the claim with its policy's and policyholder's fields, the address among them.
            Dim cc = CombinacionCorrespondencia.Utilidades.ObtieneCCSiniestros(bd.siniestros.Where(Function(x) x.idSiniestro = sv.idSiniestro).ToList).Single
            ' The letter takes Telefono1 as typed, spaces included, unlike the normalised mobile
            ' of the receipts view.
            Assert.Equal({"Calle Mayor 1", "14001", "957 000 000", "t@x.es", "Ramo " & sufijo}, {cc.Direccion, cc.CodigoPostal, cc.Telefono, cc.Email, cc.Ramo})
            Assert.Equal(New Date?(New Date(2024, 1, 1)), cc.FechaEfecto)
        End Using
    End Sub

    ' The communications with agents ask each agent, and each sub-agent apart, for the data its live receipts' policyholders lack (its query compares
    ' them with ""); the insurer settlements list shows a settlement without payment (a return to the insurers' DEVUELTO) with the insurer of its receipts' policy.
    <Fact>
    Public Sub Las_comunicaciones_con_agentes_y_las_liquidaciones_a_companias_leen_en_las_vistas_los_datos_que_faltan_el_subagente_del_recibo_y_la_compania_sin_pago()
        Dim idSub, idLiq, idCia As Integer
        Dim ids As New List(Of Integer)
        Using bd = gestionseltefenEntities.NuevoContexto()
            Dim c = NuevaCartera(bd)
            ' The email was saved in NuevaCartera. Clearing it here is written by the next save,
            ' and the filter below only matches if the view turns the missing email into "".
            c.Tomador.Email = Nothing
            Dim s As New subagentes With {.Codigo = "S" & sufijo, .Nombre = "Subagente " & sufijo, .idAgente = c.Agente.idAgente}
            bd.subagentes.AddObject(s)
            ' Two receipts: AGE without a sub-agent, then SUB with one. Each is saved inside the
            ' loop so its id is known.
            For Each conSub In {False, True}
                Dim r = NuevoRecibo(bd, c, If(conSub, "SUB", "AGE"))
                ' Moves expiry a year ahead so both receipts pass the live-receipt test
                ' FechaVencimiento >= Today.
                r.FechaVencimiento = Today.AddYears(1)
                If conSub Then r.subagentes = s
                bd.SaveChanges()
                ids.Add(r.idRecibo)
            Next
            idSub = s.idSubagente : idCia = c.Compania.idCompania
            ' A DEVUELTO settlement has no payment. The view still has to reach the insurer
            ' through the receipt's policy.
            idLiq = LiquidaACompania(bd, bd.recibos.First(Function(x) x.CodigoRecibo = "AGE" & sufijo), "TIPLIQ.DEVUELTO").idLiquidacionCia
        End Using
        Using bd = gestionseltefenEntities.NuevoContexto()
            Dim lr = bd.vf_recibosextendidos.Where(Function(x) x.FechaVencimiento >= Today And x.FechaBaja.HasValue = False And
                (x.Telefono1Tomador = "" And x.Telefono2Tomador = "" Or x.EmailTomador = "")).Where(Function(x) ids.Contains(x.idRecibo)).ToList
            Assert.Equal(ids, lr.Select(Function(x) x.idRecibo).OrderBy(Function(x) x))
            ' Ordered by id, AGE comes first since it was saved first. It has no sub-agent, while
            ' SUB carries idSub.
            Assert.Equal({Nothing, CType(idSub, Integer?)}, lr.OrderBy(Function(x) x.idRecibo).Select(Function(x) x.idSubAgente_Especial))
            Dim l = bd.vf_liquidacionesciasextendidas.Single(Function(x) x.idliquidacioncia = idLiq)
            Assert.Equal({CObj(idCia), "Compañía " & sufijo}, {CObj(l.idCompania), l.Compania})
        End Using
    End Sub

    <Fact>
    Public Sub Pendientes_de_liquidar_a_agentes_son_los_cobrados_sin_liquidar_y_las_regularizaciones_abiertas()
        Dim ids As New Dictionary(Of String, Integer)
        Dim idReg As Integer
        Using bd = gestionseltefenEntities.NuevoContexto()
            Dim c = NuevaCartera(bd)
            ' Of the six receipts, only COB (paid, commission 10, live, not settled) should be a
            ' normal pending row. SIN is unpaid, CER has no commission, BAJ is cancelled, DEV was
            ' returned by the bank and LIQ is settled.
            ids("cobrado") = NuevoRecibo(bd, c, "COB").idRecibo
            ids("sincobrar") = NuevoRecibo(bd, c, "SIN", pagado:=False).idRecibo
            ids("sincomision") = NuevoRecibo(bd, c, "CER", comision:=0).idRecibo
            Dim baja = NuevoRecibo(bd, c, "BAJ")
            baja.FechaBaja = Today : baja.idCausaBaja = Id(bd, "CABA.ER")
            Dim devuelto = NuevoRecibo(bd, c, "DEV")
            devuelto.FechaDevolucionBanco = Today
            Dim liquidado = NuevoRecibo(bd, c, "LIQ")
            ids("liquidado") = liquidado.idRecibo
            Dim la As New liquidacionesagentes With {.idAgente = c.Agente.idAgente, .idTipoLiquidacion = Id(bd, "TIPLIQAG.LIQUIDACION"), .Fecha = Now, .ReferenciaHP = "*NUEVO*"}
            la.liquidacionesagenterecibos.Add(New liquidacionesagenterecibos With {.idRecibo = liquidado.idRecibo, .Importe = 10})
            bd.liquidacionesagentes.AddObject(la)
            ' An open refund regularisation on the already settled receipt makes it come back as a
            ' commission return.
            Dim reg As New regularizacionespagosagentes With {.idRecibo = liquidado.idRecibo, .idAgente = c.Agente.idAgente, .Importe = 10, .Tipo = RegularizacionesAgentesTipos.DEVOLUCION_PAGO,
                .Concepto = "RECIBO LIQ DESCOBRADO", .FechaCreacion = Now}
            bd.regularizacionespagosagentes.AddObject(reg)
            bd.SaveChanges()
            idReg = reg.idRegularizacion
        End Using
        Using bd = gestionseltefenEntities.NuevoContexto()
            ' Filtering by this test's agent code keeps out pending receipts from other tests.
            Dim l = bd.ObtieneRecibosPendientesLiquidacionAgentes.Where(Function(x) x.CodigoAgente = "A" & sufijo).ToList
            Dim normales = l.Where(Function(x) Not x.EsRetornoComision_TMP).Select(Function(x) x.idRecibo).ToList
            Assert.Equal({ids("cobrado")}, normales)
            Dim retorno = l.Single(Function(x) x.EsRetornoComision_TMP)
            Assert.Equal(ids("liquidado"), retorno.idRecibo)
            Assert.Equal(idReg, retorno.idRegularizacion_TMP)
            ' The return is listed at the regularisation's 10 as a negative amount.
            Assert.Equal(-10.0, retorno.ImporteALiquidarAgente, 6)
            Dim idLiquidado = ids("liquidado")
            Assert.NotNull(bd.vf_recibosextendidos.Single(Function(x) x.idRecibo = idLiquidado).FechaLiquidacionAgente)
            Dim reg = bd.regularizacionespagosagentes.First(Function(x) x.idRegularizacion = idReg)
            ' Linking the regularisation to the agent settlement of its receipt closes it, so the
            ' list below no longer offers it.
            reg.idLiquidacionAgente = bd.liquidacionesagenterecibos.First(Function(x) x.idRecibo = reg.idRecibo).idLiquidacionesAgente
            bd.SaveChanges()
            Assert.DoesNotContain(bd.ObtieneRecibosPendientesLiquidacionAgentes, Function(x) x.EsRetornoComision_TMP AndAlso x.idRegularizacion_TMP = idReg)
        End Using
    End Sub

    <Fact>
    Public Sub Pendientes_de_descobro_son_los_liquidados_a_la_compania_y_dados_de_baja_por_descobro()
        Dim ids As New Dictionary(Of String, Integer)
        Using bd = gestionseltefenEntities.NuevoContexto()
            Dim c = NuevaCartera(bd)
            Dim idDes = Id(bd, "CABA.DES")
            For Each k In {"pendiente", "yadescobrado", "sinliquidar", "otracausa", "vivo"}
                ' The receipt code is the key's first three letters, upper-cased, plus its length.
                ' pendiente gives PEN9 and otracausa gives OTR9, so the length keeps same-prefix
                ' codes apart.
                Dim r = NuevoRecibo(bd, c, k.Substring(0, 3).ToUpper & k.Length)
                ids(k) = r.idRecibo
                ' Every receipt except sinliquidar is settled to the insurer.
                If k <> "sinliquidar" Then LiquidaACompania(bd, r, "TIPLIQ.LIQUIDACION")
                ' In a single-line If both statements after Then are conditional, so vivo keeps
                ' neither a cancellation date nor a cause. otracausa gets CABA.ER and the rest get
                ' CABA.DES.
                If k <> "vivo" Then r.FechaBaja = Today : r.idCausaBaja = If(k = "otracausa", Id(bd, "CABA.ER"), idDes)
                bd.SaveChanges()
                ' The DESCOBRO settlement comes after the cancellation is saved. It gives
                ' yadescobrado its FechaDescobroCia and takes it off the pending list.
                If k = "yadescobrado" Then LiquidaACompania(bd, r, "TIPLIQ.DESCOBRO")
            Next
        End Using
        Using bd = gestionseltefenEntities.NuevoContexto()
            Dim l = bd.ObtieneRecibosPendientesDescobro.Where(Function(x) x.CodigoAgente = "A" & sufijo).Select(Function(x) x.idRecibo).ToList
            ' Only the receipt that was settled, cancelled for DES and not yet reclaimed remains
            ' pending.
            Assert.Equal({ids("pendiente")}, l)
            Dim idYaDescobrado = ids("yadescobrado")
            Dim lc = bd.vf_recibosextendidos_lc.Single(Function(x) x.idRecibo = idYaDescobrado)
            Assert.NotNull(lc.FechaLiquidacionCia)
            Assert.NotNull(lc.FechaDescobroCia)
        End Using
    End Sub

    <Fact>
    Public Sub Pendientes_de_liquidar_en_agrario_son_las_comisiones_sin_fecha_de_liquidacion()
        Dim pendiente, liquidada As Integer
        Using bd = gestionseltefenEntities.NuevoContexto()
            Dim c = NuevaCartera(bd)
            Dim pa As New polizasagrario With {.poliza = "AG" & sufijo, .agentes = c.Agente, .idCia = c.Compania.idCompania, .fechaPoliza = Today}
            bd.polizasagrario.AddObject(pa)
            ' h1 has no fechaLiquidacion and must be listed; h2 has one and must not.
            Dim h1 As New historicocomisiones With {.polizasagrario = pa, .idCodigoAgente = c.Agente.idAgente, .TotalComisionAgente = 12, .comisionAgente = 12, .totalComisiones = 20, .fechaIncorporacion = Today}
            Dim h2 As New historicocomisiones With {.polizasagrario = pa, .idCodigoAgente = c.Agente.idAgente, .TotalComisionAgente = 5, .comisionAgente = 5, .totalComisiones = 8, .fechaIncorporacion = Today, .fechaLiquidacion = Today}
            bd.historicocomisiones.AddObject(h1) : bd.historicocomisiones.AddObject(h2)
            bd.SaveChanges()
            pendiente = h1.idHistoricoComisiones : liquidada = h2.idHistoricoComisiones
        End Using
        Using bd = gestionseltefenEntities.NuevoContexto()
            Dim l = bd.ObtieneComisionesPendientesLiquidacionAgentesAgrario.Select(Function(x) x.idHistoricoComisiones).ToList
            Assert.Contains(pendiente, l)
            Assert.DoesNotContain(liquidada, l)
            Dim v = bd.vf_polagrextendidas.Single(Function(x) x.poliza = "AG" & sufijo)
            ' The policy view sums its history rows' totalComisiones: 20 + 8 = 28.
            Assert.Equal(28.0, v.totalComisiones.Value, 6)
            Assert.Equal("Agente " & sufijo, v.Agente)
        End Using
    End Sub

    <Fact>
    Public Sub El_municipio_mas_coincidente_se_busca_en_el_codigo_postal_y_su_provincia()
        ' The test province code is "9" plus one hex character of the suffix. It is added only if
        ' missing, since another run may already have created it.
        Dim prov = "9" & sufijo.Substring(0, 1)
        Using bd = gestionseltefenEntities.NuevoContexto()
            If Not bd.provincias.Any(Function(p) p.CodigoProvincia = prov) Then bd.provincias.AddObject(New provincias With {.CodigoProvincia = prov, .Nombre = "Provincia " & prov})
            ' Municipality codes are the province, six suffix characters and a final 1 or 2 that
            ' tells the two apart.
            bd.municipios.AddObject(New municipios With {.CodigoMunicipio = prov & sufijo.Substring(0, 6) & "1", .CodigoProvincia = prov, .Nombre = "Villanueva de Córdoba"})
            bd.municipios.AddObject(New municipios With {.CodigoMunicipio = prov & sufijo.Substring(0, 6) & "2", .CodigoProvincia = prov, .Nombre = "Villafranca"})
            bd.SaveChanges()
            ' The postal code starts with the test province code, which ties the search to that
            ' province's municipalities.
            Dim cp = prov & "999"
            ' Case and accents don't stop a match, and a misspelt name (Cordova) still picks the
            ' closest municipality.
            Assert.Equal(prov & sufijo.Substring(0, 6) & "1", bd.ObtieneCodigoMunicipioMasCoincidente(cp, "VILLANUEVA DE CORDOBA", False))
            Assert.Equal(prov & sufijo.Substring(0, 6) & "1", bd.ObtieneCodigoMunicipioMasCoincidente(cp, "Villanueva de Cordova", False))
            Assert.Equal(prov & sufijo.Substring(0, 6) & "2", bd.ObtieneCodigoMunicipioMasCoincidente(cp, "villafranca", True))
            ' With the third argument True, a full name in any case is found, while the bare
            ' prefix "Villanueva" gives Nothing.
            Assert.Null(bd.ObtieneCodigoMunicipioMasCoincidente(cp, "Villanueva", True))
        End Using
    End Sub

    <Fact>
    Public Sub La_semilla_trae_los_codigos_los_permisos_y_un_menu_con_cada_accion_etiquetada()
        Using bd = gestionseltefenEntities.NuevoContexto()
            For Each c In {"CABA.DES", "CABA.SUST", "TIPP.CIA", "TIPP.FAE", "SITR.1", "SITR.FA", "TIPLIQ.LIQUIDACION", "TIPLIQ.DESCOBRO", "TIPLIQAG.LIQUIDACION", "CONT.NUMGEN", "CONF.PIVA", "TIPFIC.ADJCOR", "DUR.U", "TCO.U"}
                Assert.True(bd.enumeraciones.Any(Function(e) e.Codigo = c), c)
            Next
            Assert.True(bd.enumeraciones.First(Function(e) e.Codigo = "CONF.PIVA").ValorNumerico1.Value = 21D)
            Assert.True(bd.gruposenumeraciones.First(Function(g) g.Grupo = "CABA").enumeraciones.Count >= 10)
            For Each p In {"AP.CONTABILIDAD", "AP.SEG-GENERALES", "AP.ADMINISTRATIVOS", "SUPERUSUARIO"}
                Assert.True(bd.permisos.Any(Function(x) x.Codigo = p AndAlso x.activo), p)
            Next
            ' The seed script must not insert any user. The pattern ignores case and accepts the
            ' table name with or without backticks.
            Assert.DoesNotMatch("(?i)INSERT\s+INTO\s+`?usuarios`?[\s(]", gestionseltefenEntities.LeeScript("datos.sql"))
            Dim hijos = bd.menus.Where(Function(m) m.idMenuPadre.HasValue AndAlso m.MostrarEnPanel).ToList
            Assert.True(hijos.Count >= 100)
            For Each m In hijos
                ' Every menu action must be exactly CLASE then SUB, optionally PAR with a uc
                ' screen, optionally followed by OPAR, in that order and with nothing else.
                Assert.Matches("^<CLASE>(FuncionesDinamicas|ProcesosYListados)</CLASE><SUB>[A-Za-z_0-9]+</SUB>(<PAR>uc[A-Za-z]+</PAR>(<OPAR>[^<]+</OPAR>)?)?$", m.Accion)
                Dim padre = m.idMenuPadre.Value
                ' Each option's parent is a top-level menu, so the menu has exactly two levels.
                Assert.True(bd.menus.Any(Function(x) x.idMenus = padre AndAlso Not x.idMenuPadre.HasValue))
            Next
            Assert.Contains(hijos, Function(m) m.Accion.Contains("<PAR>ucLiquidacionAAgentes</PAR>"))
            Assert.Contains(hijos, Function(m) m.Accion.Contains("<SUB>GeneraExcelCMI</SUB>"))
        End Using
    End Sub

    <Fact>
    Public Sub Las_amortizaciones_y_las_liquidaciones_a_compania_llevan_el_recibo_la_poliza_y_el_tomador()
        Dim idRecibo, idPoliza, idAmortizacion As Integer
        Using bd = gestionseltefenEntities.NuevoContexto()
            Dim c = NuevaCartera(bd)
            Dim r = NuevoRecibo(bd, c, "AMO")
            idRecibo = r.idRecibo : idPoliza = c.Poliza.idPoliza
            LiquidaACompania(bd, r, "TIPLIQ.LIQUIDACION")
            Dim a As New amortizacionrecibos With {.recibos = r, .FechaAlta = Today, .FechaInicioAmortizacion = Today, .FechaFinAmortizacion = Today.AddMonths(12)}
            ' The receipt amortisation: two monthly parts not yet applied; the ledger account of their fiscal year flagged for the receipt's insurer.
            a.detallesamortizacionrecibos.Add(New detallesamortizacionrecibos With {.Mes = 219601, .ValorAmortizado = 60, .ValorAcumulado = 60, .ValorResidual = 40D})
            a.detallesamortizacionrecibos.Add(New detallesamortizacionrecibos With {.Mes = 219602, .ValorAmortizado = 40, .ValorAcumulado = 100, .ValorResidual = 0D})
            bd.amortizacionrecibos.AddObject(a)
            ' The account belongs to a fiscal year covering 2196 and is flagged for the policy's
            ' insurer. This is how the detail view finds NumeroCuenta for each part.
            bd.cuentas.AddObject(New cuentas With {.NumeroCuenta = "4800" & sufijo.Substring(0, 4), .Denominacion = "Amortización " & sufijo, .EsCuentaFinal = True,
                .ejercicioscontables = New ejercicioscontables With {.Descripcion = "E" & sufijo, .FechaInicio = #1/1/2196#, .FechaFin = #12/31/2196#, .FechaApertura = Now}, .idEmpresaAmortizacion = c.Poliza.idCompania})
            bd.SaveChanges()
            idAmortizacion = a.idAmortizacion
        End Using
        Using bd = gestionseltefenEntities.NuevoContexto()
            Dim va = bd.Obtiene_ve_amortizacionrecibos.Single(Function(x) x.idAmortizacion = idAmortizacion)
            Assert.Equal("T" & sufijo, va.CIFTomador)
            ' The summary adds the parts, 60 + 40 = 100, and its residual 0 matches the last
            ' part's.
            Assert.Equal(100.0, va.ValorAmortizado.Value, 6)
            Assert.Equal(0D, va.ValorResidual.Value)
            ' The amortisations' summary lists the parts of the months asked for (to mark them applied), with the insurer's account.
            Assert.Equal(1, bd.Obtiene_ve_detallesamortizacionrecibos(#1/1/2196#, #1/31/2196#).Count(Function(x) x.idAmortizacion = idAmortizacion))
            ' 2196 is a leap year, so 29 February is a valid end date for the range.
            Dim vd = bd.Obtiene_ve_detallesamortizacionrecibos(#1/1/2196#, #2/29/2196#).Where(Function(x) x.idAmortizacion = idAmortizacion).ToList
            Assert.Equal(2, vd.Count)
            Assert.All(vd, Sub(x) Assert.Equal("4800" & sufijo.Substring(0, 4), x.NumeroCuenta))
            Assert.All(vd, Sub(x) Assert.Equal(idRecibo, x.idRecibo.Value))
            Assert.All(vd, Sub(x) Assert.Equal("T" & sufijo, x.CIFTomador))
            ' Listing the parts leaves both rows in the table.
            Assert.Equal(2, bd.detallesamortizacionrecibos.Count(Function(x) x.idAmortizacion = idAmortizacion))
            Assert.Equal(idPoliza, bd.vf_liquidacionesrecibosextendidas.First(Function(x) x.idRecibo = idRecibo).idPoliza)
        End Using
    End Sub
End Class
