Imports bdGestionSeltefen

' The imports of insurers' files (EIAC policies and receipts, Patria Hispania, CASER) through the data layer's calls, on
' files written in the layout of RegistrosFicheros. Each test adds its own insurer (code = suffix), agent, branch and policy.
<Collection("BD")>
Public Class ImportacionesTests
    ''' <summary>
    ''' A fresh tag for each test; it is the new insurer's code and the tail of the policy, agent,
    ''' branch and receipt codes.
    ''' </summary>
    Private ReadOnly sufijo As String = Guid.NewGuid().ToString("N").Substring(0, 8)
    ''' <summary>
    ''' Eight digits taken from the tag read as hexadecimal, kept modulo 10^8 and zero-padded; tag
    ''' "0000001a" gives 26, so "00000026".
    ''' </summary>
    Private ReadOnly dni As String = (Convert.ToInt64(sufijo, 16) Mod 100000000).ToString("00000000")

    Public Sub New(bd As BaseDatosPrueba)
    End Sub

    ''' <summary>
    ''' Returns the id of an enumeraciones row by its code; First throws if the code is not in the
    ''' database.
    ''' </summary>
    Private Shared Function Id(bd As gestionseltefenEntities, codigo As String) As Integer
        Return bd.enumeraciones.First(Function(e) e.Codigo = codigo).idEnumeracion
    End Function

    ' Policy E+suffix of a new insurer, agent A+suffix and branch R+suffix, with a portfolio rate of 10% for the insurer.
    Private Function NuevaPoliza(bd As gestionseltefenEntities) As polizassg
        ' The policy, its new insurer, agent and branch are saved in one SaveChanges, together
        ' with the 10% portfolio rate that the receipt commissions below come from.
        Dim p As New polizassg With {.NumeroPoliza = "E" & sufijo, .agentes = New agentes With {.Codigo = "A" & sufijo, .Nombre = "Agente"},
            .companias = New companias With {.Codigo = sufijo, .Nombre = "Cía " & sufijo, .FechaAlta = Today}, .ramos = New ramos With {.Codigo = "R" & sufijo},
            .FechaEfecto = #1/1/2030#, .FechaVencimiento = #1/1/2031#, .FechaIncorporacionPropuesta = Today, .FechaModificacion = Now, .idTipoCobro = Id(bd, "TCO.A")}
        bd.polizassg.AddObject(p)
        bd.comisionescompanias.AddObject(New comisionescompanias With {.companias = p.companias, .PorcentajeComisionCartera = 10})
        bd.SaveChanges()
        Return p
    End Function

    ''' <summary>
    ''' The lines are joined with LF into the content, so with no lines the content is empty; every
    ''' file of a test shares the name F+tag, which the import calls also receive.
    ''' </summary>
    Private Function Fichero(bd As gestionseltefenEntities, p As polizassg, tipo As Integer, ParamArray lineas As String()) As ficheroscompanias
        Dim f As New ficheroscompanias With {.idCompania = p.idCompania, .Tipo = tipo, .FechaCreacion = Now, .NombreFichero = "F" & sufijo, .Contenido = String.Join(vbLf, lineas)}
        bd.ficheroscompanias.AddObject(f)
        bd.SaveChanges()
        Return f
    End Function

    <Fact>
    Public Sub Las_polizas_EIAC_crean_la_nueva_con_su_tomador_una_vez_su_suplemento_por_el_codigo_de_la_compania_anulan_la_existente_y_rechazan_el_registro_mal_formado()
        Dim idRamoCia As Integer
        Using bd = gestionseltefenEntities.NuevoContexto()
            Dim p = NuevaPoliza(bd)
            ' The insurer's branch code X (a DGS branch row) stands for branch Q.
            Dim q As New ramos With {.Codigo = "Q" & sufijo}
            ' Saved first so that q's idRamo is known for the mapping row.
            bd.ramos.AddObject(q)
            bd.SaveChanges()
            Dim rc As New ramosdgscompania With {.CodigoEntidad = "X" & sufijo, .idCompania = p.idCompania, .idRamoSeltefen = q.idRamo}
            bd.ramosdgscompania.AddObject(rc)
            bd.SaveChanges()
            idRamoCia = rc.idRamoDGSCompania
            ' The 8 digits plus the letter at position (number mod 23) in that string; 00000024
            ' gives index 1, which is 'R'.
            Dim nif = dni & "TRWAGMYFPDXBNJZSQVHLCKE"(CInt(CLng(dni) Mod 23))
            ' New policy N, supplement 0, branch R, effective 01/02/2030, expiring 01/02/2031,
            ' with the holder's NIF, name, surname and address, and agent A.
            Dim nueva = $"N{sufijo};0;R{sufijo};A;01/02/2030;01/02/2031;;{nif};Ana;Pérez;Calle 1;A{sufijo}"
            ' Five records: N twice, the existing E with a cancellation date of 15/03/2030, M with
            ' the impossible date 31/02/2030, and N's supplement 1 under the insurer's branch code
            ' X, effective 01/08/2030.
            Dim f = Fichero(bd, p, 1, nueva, nueva, $"E{sufijo};0;R{sufijo};A;;;15/03/2030;{nif}", $"M{sufijo};0;R{sufijo};A;31/02/2030",
                $"N{sufijo};1;X{sufijo};A;01/08/2030;01/02/2031;;{nif};Ana;Pérez;Calle 1;A{sufijo}")
            ' A file with no lines.
            Dim vacio = Fichero(bd, p, 1)
            Dim errs As List(Of ficheroscompanias) = Nothing
            Dim filas = EIAC_Polizas.ImportaPolizasEIAC(bd, True, {f, vacio}.ToList, "F" & sufijo, errs)
            ' There is one row per record: both copies of N pass the import, and only M fails.
            Assert.Equal({True, True, True, False, True}, filas.Select(Function(x) x.Correcto))
            Assert.StartsWith("REGISTRO MAL FORMADO", filas(3).Mensaje)
            ' The empty file comes back alone in errs and gives no row.
            Assert.Equal(vacio, errs.Single)
            ' CABA.CIE is the cause passed in for the cancellations the file carries.
            EIAC_Polizas.GuardaPolizasEIAC(bd, filas, Id(bd, "CABA.CIE"))
        End Using
        Using bd = gestionseltefenEntities.NuevoContexto()
            Dim l = bd.polizassg.Where(Function(x) x.NumeroPoliza = "N" & sufijo).OrderBy(Function(x) x.NumeroSuplemento).ToList
            ' The repeated N produced a single policy, so together with the supplement there are
            ' two.
            Assert.Equal(2, l.Count)
            Dim n = l(0), s = l(1)
            ' The holder's name is built from the record as surname, comma, name, with no space.
            Assert.Equal({"R" & sufijo, "A" & sufijo, "Pérez,Ana"}, {n.ramos.Codigo, n.agentes.Codigo, n.Tomador.RazonSocial})
            ' The supplement supersedes the policy by the program's rule, and takes the branch of the insurer's code.
            Assert.Equal({CObj(True), #8/1/2030#, Id(bd, "CABA.SUPL")}, {CObj(n.TieneSuplementoPosterior), n.FechaBaja.Value, n.idCausaBaja.Value})
            ' The supplement also keeps the mapping row's id in idRamoDGSCia.
            Assert.Equal({CObj("Q" & sufijo), idRamoCia}, {CObj(s.ramos.Codigo), s.idRamoDGSCia})
            ' E's holder, matched by the same NIF, is the very entity created for N.
            Assert.Same(n.Tomador, bd.polizassg.Single(Function(x) x.NumeroPoliza = "E" & sufijo).Tomador)
            ' N keeps its own expiry date; the supplement does not change it.
            Assert.Equal(#2/1/2031#, n.FechaVencimiento)
            Dim e = bd.polizassg.Single(Function(x) x.NumeroPoliza = "E" & sufijo)
            Assert.Equal(#3/15/2030#, e.FechaBaja.Value)
            ' The existing policy takes the file's date and the cause passed in.
            Assert.Equal(Id(bd, "CABA.CIE"), e.idCausaBaja)
            ' The malformed record left no policy.
            Assert.False(bd.polizassg.Any(Function(x) x.NumeroPoliza = "M" & sufijo))
        End Using
    End Sub

    <Fact>
    Public Sub Los_recibos_EIAC_incorporan_el_nuevo_con_comision_anulan_el_anulado_y_separan_duplicados_y_mal_formados()
        Using bd = gestionseltefenEntities.NuevoContexto()
            Dim p = NuevaPoliza(bd)
            For Each n In {"1", "2", "3"}
                ' Receipts tag/1 to tag/3 on the policy, effective on the 1st of January, February
                ' and March 2030.
                bd.recibos.AddObject(New recibos With {.CodigoRecibo = sufijo & "/" & n, .polizassg = p, .idTipo = Id(bd, "TRC.C"), .FechaEfecto = New Date(2030, CInt(n), 1),
                    .FechaVencimiento = #1/1/2031#, .FechaInicio = #1/1/2030#, .FechaImpresionTalon = Today, .FechaModificacion = Now, .TotalRecibo = 50})
            Next
            ' By number: 5 is new (total 121, net 100, consorcio 1, tax 20); 1 already exists; 2
            ' carries a cancellation date of 15/02/2030; 4 has a new number but March's effective
            ' date, like receipt 3; 6 has "121,5".
            Dim f = Fichero(bd, p, 2, $"5;E{sufijo};C;01/06/2030;01/01/2031;121;100;1;20", $"1;E{sufijo};Cartera;01/01/2030;01/01/2031;50",
                $"2;E{sufijo};C;01/02/2030;01/01/2031;50;;;;;15/02/2030", $"4;E{sufijo};C;01/03/2030;01/01/2031;50", $"6;E{sufijo};C;01/06/2030;01/01/2031;121,5")
            Dim dup As New List(Of String), anu As New List(Of String)
            Dim filas = recibos.ImportaRecibosFicsCias(bd, {f}.ToList, "2030", True, False, False, dup, anu)
            ' Only receipt 5 is ready to save.
            Assert.Equal({True, False, False, False, False}, filas.Select(Function(x) x.Correcto))
            Assert.Equal({"RECIBO CORRECTO", "RECIBO YA EXISTENTE", "RECIBO ANULADO EN LA COMPAÑÍA"}, filas.Take(3).Select(Function(x) x.Mensaje))
            ' Receipt 4 is correctable, and the existing receipt with the same effective date,
            ' tag/3, is listed in dup.
            Assert.True(filas(3).Corregible)
            Assert.StartsWith("REGISTRO MAL FORMADO", filas(4).Mensaje)
            Assert.Equal({sufijo & "/3"}, dup)
            ' The cancelled receipt's stored code goes into anu, which is then passed to the save.
            Assert.Equal({sufijo & "/2"}, anu)
            ' Only the correct rows are saved, and both other row lists are empty.
            recibos.GuardaRecibosEIAC(bd, filas.Where(Function(x) x.Correcto).ToList, anu, New List(Of ReciboAIncorporar), New List(Of ReciboAIncorporar), True, {f}.ToList,
                bd.comisionescompanias.ToList, bd.comisionesagentes.ToList, bd.enumeraciones.Where(Function(x) x.gruposenumeraciones.Grupo = "DUR").ToList)
        End Using
        Using bd = gestionseltefenEntities.NuevoContexto()
            Dim r = bd.recibos.Single(Function(x) x.CodigoRecibo = sufijo & "/5")
            ' The commission is the insurer's 10% portfolio rate on the net premium: 10% of 100 =
            ' 10.
            Assert.Equal({121.0, 100.0, 10.0}, {r.TotalRecibo.Value, r.PrimaNeta.Value, r.TotalComision.Value})
            Assert.Equal({0D, 1D, 20D, 0D}, {r.BonificacionORecargo.Value, r.Consorcio.Value, r.Impuesto.Value, r.Sobrecomision.Value}) ' the receipt export, the agent's portfolio and the over-commissions read them with .Value
            ' 121 - 10 = 111 is left for the insurer.
            Assert.Equal(111D, r.LiquidoCia)
            ' The receipt named in anu ends cancelled with CABA.CIE.
            Assert.Equal(Id(bd, "CABA.CIE"), bd.recibos.Single(Function(x) x.CodigoRecibo = sufijo & "/2").idCausaBaja)
            ' Saving marks the file as processed.
            Assert.True(bd.ficheroscompanias.Single(Function(x) x.NombreFichero = "F" & sufijo).FechaProcesado.HasValue)
        End Using
    End Sub

    ' IncorporaRecibosPatriaHispania hands GuardaRecibosEIAC the rows it reads (number only, type CARTERA, total, policy)
    ' with its rate lists: the total is the net premium and the amounts the row lacks are 0 (the receipt export, the agent's
    ' portfolio, the over-commissions and the commission recalculation read them with .Value), also without a rate.
    <Fact>
    Public Sub Los_recibos_de_Patria_Hispania_se_guardan_con_el_codigo_de_la_compania_y_sus_comisiones()
        Using bd = gestionseltefenEntities.NuevoContexto()
            Dim p = NuevaPoliza(bd)
            ' The number keeps its leading zeros; the stored code is the insurer code, a slash and
            ' this number as given.
            Dim fila As New ReciboAIncorporar With {.Correcto = True, .Código_Recibo = "000000007", .Tipo = "CARTERA", .Poliza = p, .Total_Recibo = 200,
                .Fecha_Efecto = #1/1/2030#, .Fecha_Vencimiento = #1/1/2031#, .Fecha_Fichero = Now}
            Dim sinTarifa As New ReciboAIncorporar With {.Correcto = True, .Código_Recibo = "000000008", .Tipo = "CARTERA", .Poliza = p, .Total_Recibo = 50,
                .Fecha_Efecto = #1/1/2030#, .Fecha_Vencimiento = #1/1/2031#, .Fecha_Fichero = Now}
            ' Each row is saved by its own call, the first with the insurer's 10% rate and the
            ' second with no rate at all.
            For Each c In {(fila, bd.comisionescompanias.Where(Function(x) x.idCompania = p.idCompania).ToList), (sinTarifa, New List(Of comisionescompanias))}
                recibos.GuardaRecibosEIAC(bd, {c.Item1}.ToList, New List(Of String), New List(Of ReciboAIncorporar), New List(Of ReciboAIncorporar), False, Nothing,
                    c.Item2, bd.comisionesagentes.ToList, bd.enumeraciones.Where(Function(x) x.gruposenumeraciones.Grupo = "DUR").ToList)
            Next
        End Using
        Using bd = gestionseltefenEntities.NuevoContexto()
            Dim r = bd.recibos.Single(Function(x) x.CodigoRecibo = sufijo & "/000000007")
            Assert.Equal({"TRC.C", "E" & sufijo}, {r.enumeraciones1.Codigo, r.polizassg.NumeroPoliza})
            ' 10% of 200 = 20.
            Assert.Equal(20.0, r.TotalComision)
            Assert.Equal({200D, 0D, 0D, 0D, 0D}, {CDec(r.PrimaNeta.Value), r.BonificacionORecargo.Value, r.Consorcio.Value, r.Impuesto.Value, r.Sobrecomision.Value})
            Dim s = bd.recibos.Single(Function(x) x.CodigoRecibo = sufijo & "/000000008")
            ' With no rate, the commission, the agent's base and the agent's commission are 0
            ' rather than empty.
            Assert.Equal({50.0, 0.0, 0.0, 0.0}, {s.PrimaNeta.Value, s.TotalComision.Value, s.BaseComisionAgente.Value, s.ComisionAgente.Value})
            ' The policy was created without a duration and now has DUR.A from the DUR list passed
            ' in.
            Assert.Equal("DUR.A", r.polizassg.enumeraciones3.Codigo)
        End Using
    End Sub

    ' A refused record (G's with a bad year) leaves the policy as it was when the next one (N) is saved; a new policy has
    ' 0 collected commissions until its commissions arrive (the agrarian policy shows their percentages).
    ' The policyholder is also the insured, whose CIF the DGS returns read.
    <Fact>
    Public Sub Los_ficheros_de_CASER_crean_o_actualizan_la_poliza_y_suman_sus_comisiones_una_vez()
        Using bd = gestionseltefenEntities.NuevoContexto()
            Dim p = NuevaPoliza(bd)
            ' Record G: the policy, the insurer code (the tag), date 01/04/2030, year 2030, the
            ' agent, the CIF, the name and the amounts 1000, 30 and 70.
            Dim pol = $"G{sufijo};{sufijo};01/04/2030;2030;1;A{sufijo};;B12345674;Cooperativa;;1000;30;70"
            ' Five records: G, G again with 1500, G with 01/05/2030 and year X, a new policy N,
            ' and H with only three fields and an ISO date.
            Dim errores = polizasagrario.IncorporaPolizasCaser(bd, String.Join(vbLf, pol, pol.Replace(";1000;", ";1500;"), pol.Replace("01/04/2030;2030", "01/05/2030;X"),
                pol.Replace("G" & sufijo, "N" & sufijo), $"H{sufijo};{sufijo};2030-04-01"))
            ' Each error starts with its policy number, and "G" plus the tag is 9 characters.
            Assert.Equal({"G" & sufijo, "H" & sufijo}, errores.Select(Function(x) x.Substring(0, 9)))
            Dim n = bd.polizasagrario.Where(Function(x) x.poliza = "N" & sufijo).ToList.Single
            Assert.Equal({0.0, 0.0}, {n.comisionesComisionAgente.Value, n.totalComisiones.Value})
            Dim com = $"G{sufijo};2030;5;10;1000;30;70;;;;;100;30"
            ' The lines are G's commissions, the same line again, G's line with -10/-20 and
            ' -30/-10 in place of 30/70 and 100/30, and X, a policy that does not exist.
            errores = polizasagrario.IncorporaComisionesCaser(bd, "C" & sufijo, String.Join(vbLf, com, com, com.Replace(";30;70;", ";-10;-20;").Replace(";100;30", ";-30;-10"), $"X{sufijo};2030;5;10"))
            ' The sums below show the repeated line was added only once, so the two errors are
            ' that line and X.
            Assert.Equal(2, errores.Count)
        End Using
        Using bd = gestionseltefenEntities.NuevoContexto()
            Dim g = bd.polizasagrario.Where(Function(x) x.poliza = "G" & sufijo).ToList.Single
            ' 1500 comes from the second record; the agent gets 30 - 10 = 20 and Seltefen 70 - 20
            ' = 50, for a total of 70.
            Assert.Equal({1500.0, 20.0, 50.0, 70.0}, {g.primaComercialNeta.Value, g.comisionesComisionAgente.Value, g.comisionesComisionSeltefen, g.totalComisiones.Value})
            ' The refused record's 01/05/2030 never reached the policy.
            Assert.Equal(#4/1/2030#, g.fechaPoliza)
            ' The holder and the insured both carry the record's CIF, and the insurer is the one
            ' whose code is the tag.
            Assert.Equal({"A" & sufijo, "B12345674", "B12345674", sufijo}, {g.agentes.Codigo, g.entidades.CIF, g.entidades1?.CIF, g.companias.Codigo})
            ' Every history row keeps the commissions file's name and the policy's agent.
            Assert.True(g.historicocomisiones.All(Function(x) x.nombreFichero = "C" & sufijo AndAlso x.idCodigoAgente = g.idAgente))
        End Using
    End Sub
End Class
