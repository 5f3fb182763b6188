Imports bdGestionSeltefen

' The entries the data layer posts by itself for receipts: the nightly job of the receipts paid to the agent and the entry of a
' billed receipt paid at the insurer. Each test adds its own agent, insurer, policy and receipt, told apart by a random suffix,
' and signs as a user of its own (Utilidades.dsc, given back afterwards).
<Collection("BD")>
Public Class ContabilidadTests
    Implements IDisposable
    Private ReadOnly sufijo As String = Guid.NewGuid().ToString("N").Substring(0, 8)
    ''' <summary>
    ''' VB runs field initializers before the constructor body, so this captures the session in
    ''' effect before the constructor replaces it, ready for Dispose to put back.
    ''' </summary>
    Private ReadOnly sesionAnterior As tsl5.Datos.DatosSesionCliente = Utilidades.dsc

    Public Sub New(bd As BaseDatosPrueba)
        Using ctx = gestionseltefenEntities.NuevoContexto()
            ' The entries the data layer posts are stamped with this user, which lets a test check
            ' the posting user.
            EntraComoUsuarioNuevo(ctx, "c", sufijo)
        End Using
    End Sub

    ' Signs in (Utilidades.dsc) as a new user, inicial+sufijo, of a group of its own.
    Friend Shared Sub EntraComoUsuarioNuevo(ctx As gestionseltefenEntities, inicial As String, sufijo As String)
        ' The group is created through the navigation property, so a single SaveChanges inserts
        ' both rows and fills idUsuario.
        Dim u As New usuarios With {.Usuario = inicial & sufijo, .SHA1Passwd = "x", .gruposusuarios = New gruposusuarios With {.Nombre = "G" & sufijo}}
        ctx.usuarios.AddObject(u)
        ctx.SaveChanges()
        ' The session holds only the user id, which is read after SaveChanges has assigned it.
        Utilidades.dsc = New tsl5.Datos.DatosSesionCliente With {.idUsuario = u.idUsuario}
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' Other classes of the collection would otherwise keep running as this test's user.
        Utilidades.dsc = sesionAnterior
    End Sub

    Private Shared Function Id(bd As gestionseltefenEntities, codigo As String) As Integer
        Return bd.enumeraciones.First(Function(e) e.Codigo = codigo).idEnumeracion
    End Function

    ' A receipt of 100 with a commission of 12, billed, effective yesterday, of a new policy of a new insurer (code = suffix)
    ' and of a new agent whose receivable account is 43+suffix.
    Private Function NuevoRecibo(bd As gestionseltefenEntities, tipoPago As String, Optional defecto As String = "") As recibos
        ' Dates are taken from the database server's clock. Yesterday makes the receipt already
        ' effective and billed.
        Dim ayer = bd.AhoraMysql().Date.AddDays(-1)
        ' Only "AgenteSinCuenta" leaves the agent without a receivable account; any other value
        ' gives "43" plus the suffix.
        Dim ag As New agentes With {.Codigo = "A" & sufijo, .Nombre = "Agente " & sufijo, .CuentaContableR = If(defecto = "AgenteSinCuenta", Nothing, "43" & sufijo)}
        Dim p As New polizassg With {.NumeroPoliza = "P" & sufijo, .agentes = ag, .companias = New companias With {.Codigo = sufijo, .Nombre = "Compañía " & sufijo, .FechaAlta = ayer},
            .ramos = New ramos With {.Codigo = "R" & sufijo, .Descripcion = "Ramo"}, .FechaEfecto = ayer, .FechaVencimiento = ayer.AddYears(1), .FechaIncorporacionPropuesta = ayer,
            .FechaModificacion = Now, .idTipoCobro = Id(bd, "TCO.A")}
        ' Each defect changes one field. "NoVencido" sets the effect date to tomorrow (yesterday +
        ' 2), "SinFacturar" leaves FechaFacturacion empty, and "Anulado" sets FechaBaja to
        ' yesterday. Any other value gives a billed, effective, live receipt.
        Dim r As New recibos With {.CodigoRecibo = "R" & sufijo, .NumeroRecibo = "1", .polizassg = p, .agentes = ag, .idTipo = Id(bd, "TRC.E"), .idTipoPago = Id(bd, tipoPago),
            .FechaEfecto = If(defecto = "NoVencido", ayer.AddDays(2), ayer), .FechaVencimiento = ayer.AddYears(1), .FechaInicio = ayer, .FechaImpresionTalon = ayer, .FechaModificacion = Now,
            .TotalRecibo = 100, .PrimaNeta = 80, .TotalComision = 12, .FechaFacturacion = If(defecto = "SinFacturar", CType(Nothing, Date?), ayer),
            .FechaBaja = If(defecto = "Anulado", ayer, CType(Nothing, Date?))}
        bd.recibos.AddObject(r)
        bd.SaveChanges()
        ' ayer.AddDays(1) is the server's today, the same date the insurer-payment tests later
        ' pass to AbreEjercicio to get the year's id.
        ejercicioscontables.AbreEjercicio(bd, ayer.AddDays(1))
        Return r
    End Function

    ' The entries applied to the receipt (aplicacionesasientos of type Recibos).
    Friend Shared Function AsientosDe(bd As gestionseltefenEntities, idRecibo As Integer) As List(Of asientos)
        ' The enum is converted once, before the query, so the lambda compares the Tipo column
        ' with a plain Integer.
        Dim tipo = CInt(Enums.TipoAplicacionAsientoEnum.Recibos)
        Return bd.aplicacionesasientos.Where(Function(x) x.Tipo = tipo AndAlso x.idAplicacion = idRecibo).Select(Function(x) x.asientos).ToList
    End Function

    ' The entry's lines as (account, debe, haber) by account, after checking that it balances and that its amount is the debe.
    Private Shared Function Lineas(a As asientos) As List(Of (String, Decimal, Decimal))
        ' Fails before returning if the entry's debits and credits differ.
        Assert.Equal(a.apuntes.Sum(Function(x) x.Debe), a.apuntes.Sum(Function(x) x.Haber))
        Assert.Equal(a.apuntes.Sum(Function(x) x.Debe), a.Importe)
        ' Sorting by account number lets the expected tuples be written in ascending order, e.g.
        ' 4190…, 4400…, 7050….
        Return a.apuntes.OrderBy(Function(x) x.cuentas.NumeroCuenta).Select(Function(x) (x.cuentas.NumeroCuenta, x.Debe, x.Haber)).ToList
    End Function

    <Fact>
    Public Sub El_recibo_pagado_al_agente_pasa_de_la_compania_a_la_cuenta_del_agente_y_deja_la_fecha_de_pago_a_la_remesa()
        Dim idRecibo, generacion As Integer
        Using bd = gestionseltefenEntities.NuevoContexto()
            idRecibo = NuevoRecibo(bd, "TIPP.AG").idRecibo
            ' One above the current value of CONT.NUMGEN. The inserted generation row has no
            ' FechaCreacion, and the last assertion checks that the job filled it in.
            generacion = CInt(bd.enumeraciones.First(Function(e) e.Codigo = "CONT.NUMGEN").ValorNumerico1.Value) + 1
            bd.ExecuteStoreCommand("INSERT INTO registrosactualizados (NumeroGeneracion) VALUES ({0});", generacion)
        End Using
        ' At least one, because this receipt qualifies. The count can include other receipts
        ' pending in the shared database.
        Assert.True(recibos.ContabilizaRecibosPagoAG() >= 1)
        Using bd = gestionseltefenEntities.NuevoContexto()
            Assert.Null(bd.recibos.First(Function(x) x.idRecibo = idRecibo).FechaPago)
            Dim a = AsientosDe(bd, idRecibo).Single()
            ' The 100 is debited to the agent's account 43+suffix and credited to 4400+suffix, the
            ' insurer's account built from its code.
            Assert.Equal({("43" & sufijo, 100D, 0D), ("4400" & sufijo, 0D, 100D)}, Lineas(a))
            ' The entry carries the user the constructor signed in with.
            Assert.Equal(Utilidades.dsc.idUsuario, a.idUsuario)
            Assert.True(bd.ExecuteStoreQuery(Of Date?)("SELECT FechaCreacion FROM registrosactualizados WHERE NumeroGeneracion = {0};", generacion).Single().HasValue)
        End Using
    End Sub

    <Fact>
    Public Sub Un_recibo_pagado_al_agente_ya_contabilizado_no_se_contabiliza_otra_vez_aunque_pierda_la_fecha_de_pago()
        Dim idRecibo As Integer
        Using bd = gestionseltefenEntities.NuevoContexto()
            idRecibo = NuevoRecibo(bd, "TIPP.AG").idRecibo
        End Using
        ' The first run posts the entry for the receipt.
        recibos.ContabilizaRecibosPagoAG()
        Using bd = gestionseltefenEntities.NuevoContexto()
            ' The receipt is saved with FechaPago empty. A single entry after the second run shows
            ' that the job did not post it again.
            bd.recibos.First(Function(x) x.idRecibo = idRecibo).FechaPago = Nothing
            bd.SaveChanges()
        End Using
        recibos.ContabilizaRecibosPagoAG()
        Using bd = gestionseltefenEntities.NuevoContexto()
            Assert.Single(AsientosDe(bd, idRecibo))
            Assert.Null(bd.recibos.First(Function(x) x.idRecibo = idRecibo).FechaPago)
        End Using
    End Sub

    <Theory>
    <InlineData("SinFacturar")>
    <InlineData("NoVencido")>
    <InlineData("Anulado")>
    <InlineData("AgenteSinCuenta")>
    Public Sub Un_recibo_pagado_al_agente_espera_si_no_esta_facturado_vencido_y_vivo_o_su_agente_no_tiene_cuenta(defecto As String)
        Dim idRecibo As Integer
        Using bd = gestionseltefenEntities.NuevoContexto()
            idRecibo = NuevoRecibo(bd, "TIPP.AG", defecto).idRecibo
        End Using
        recibos.ContabilizaRecibosPagoAG()
        Using bd = gestionseltefenEntities.NuevoContexto()
            ' For each defect the job posts nothing and FechaPago stays empty.
            Assert.Empty(AsientosDe(bd, idRecibo))
            Assert.Null(bd.recibos.First(Function(x) x.idRecibo = idRecibo).FechaPago)
        End Using
    End Sub

    <Fact>
    Public Sub El_recibo_facturado_cobrado_en_la_compania_anula_su_facturacion()
        Dim idRecibo, idAsiento As Integer
        Using bd = gestionseltefenEntities.NuevoContexto()
            Dim r = NuevoRecibo(bd, "TIPP.BA")
            idRecibo = r.idRecibo
            ' The year's id is passed to the entry, whose date is expected to be the server's
            ' today.
            Dim ej = ejercicioscontables.AbreEjercicio(bd, bd.AhoraMysql().Date)
            idAsiento = asientos.GeneraAsientoReciboPagadoEnCiaYaFacturado(bd, r, ej.idEjercicio).idAsiento
        End Using
        Using bd = gestionseltefenEntities.NuevoContexto()
            Dim a = AsientosDe(bd, idRecibo).Single()
            Assert.Equal(idAsiento, a.idAsiento)
            Assert.Equal(bd.AhoraMysql().Date, a.Fecha)
            ' The commission of 12 goes to 7050+suffix and the net 88 (100 − 12) to 4190+suffix,
            ' against the full 100 credited to 4400+suffix. The debits, 88 + 12, match the credit
            ' of 100.
            Assert.Equal({("4190" & sufijo, 88D, 0D), ("4400" & sufijo, 0D, 100D), ("7050" & sufijo, 12D, 0D)}, Lineas(a))
        End Using
    End Sub

    <Theory>
    <InlineData("SinFacturar", "no está facturado")>
    <InlineData("YaContabilizado", "Ya se generó un asiento")>
    <InlineData("TIPLIQ.DEVUELTO", "ya está en una liquidación")>
    Public Sub El_asiento_de_cobrado_en_la_compania_se_rechaza_sin_facturacion_que_anular(caso As String, motivo As String)
        Using bd = gestionseltefenEntities.NuevoContexto()
            ' Only "SinFacturar" is passed on as a defect; the other cases start from a normal
            ' billed receipt.
            Dim r = NuevoRecibo(bd, "TIPP.BA", If(caso = "SinFacturar", caso, ""))
            Dim ej = ejercicioscontables.AbreEjercicio(bd, bd.AhoraMysql().Date)
            ' The first call succeeds, so the second must be refused with the "already generated"
            ' message.
            If caso = "YaContabilizado" Then asientos.GeneraAsientoReciboPagadoEnCiaYaFacturado(bd, r, ej.idEjercicio)
            If caso.StartsWith("TIPLIQ") Then
                ' The receipt is put into an insurer settlement of type TIPLIQ.DEVUELTO for 88
                ' before the call.
                Dim l As New liquidacionescompanias With {.idTipoLiquidacion = Id(bd, caso), .Fecha = Now, .ReferenciaHP = "*NUEVO*"}
                l.liquidacionescompaniasrecibos.Add(New liquidacionescompaniasrecibos With {.idRecibo = r.idRecibo, .Importe = 88})
                bd.liquidacionescompanias.AddObject(l)
                bd.SaveChanges()
            End If
            ' The count is taken before the refused call, so an equal count afterwards shows that
            ' a rejection posts nothing.
            Dim antes = AsientosDe(bd, r.idRecibo).Count
            Assert.Contains(motivo, Assert.Throws(Of InvalidOperationException)(Sub() asientos.GeneraAsientoReciboPagadoEnCiaYaFacturado(bd, r, ej.idEjercicio)).Message)
            Assert.Equal(antes, AsientosDe(bd, r.idRecibo).Count)
        End Using
    End Sub
End Class
