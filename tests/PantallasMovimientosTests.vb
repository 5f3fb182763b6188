Imports bdGestionSeltefen

' The non-WPF parts of the movement screens: the cash entries of ucGeneraApuntesContado and the supplement a new one
' supersedes after the policy screen's save. Each test adds its own insurer, policy and receipt (random suffix) and
' signs as a user of its own (Utilidades.dsc, given back afterwards).
<Collection("BD")>
Public Class PantallasMovimientosTests
    Implements IDisposable
    ''' <summary>
    ''' Each xUnit test runs on a new instance, so every test gets its own eight hex characters,
    ''' appended to codes and numbers so its rows don't clash with those of other tests in the
    ''' shared database.
    ''' </summary>
    Private ReadOnly sufijo As String = Guid.NewGuid().ToString("N").Substring(0, 8)
    ''' <summary>
    ''' Read when the instance is built, before the constructor signs in as another user, so Dispose
    ''' can put the earlier session back.
    ''' </summary>
    Private ReadOnly sesionAnterior As tsl5.Datos.DatosSesionCliente = Utilidades.dsc

    ''' <summary>
    ''' The database fixture is taken only so xUnit provides it. The body signs in as a fresh user
    ''' and makes sure a fiscal year covers the database's today before any test posts entries.
    ''' </summary>
    Public Sub New(bd As BaseDatosPrueba)
        Using ctx = gestionseltefenEntities.NuevoContexto()
            ContabilidadTests.EntraComoUsuarioNuevo(ctx, "m", sufijo)
            ' The date comes from the database clock, the same clock the receipts' dates and the
            ' expected payment date are read from.
            ejercicioscontables.AbreEjercicio(ctx, ctx.AhoraMysql().Date)
        End Using
    End Sub

    ''' <summary>
    ''' xUnit calls this after each test, so a later test starts with the session that was current
    ''' before this class signed in.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        Utilidades.dsc = sesionAnterior
    End Sub

    ''' <summary>
    ''' First throws if the seed lacks the code, so a missing enumeration stops the test at setup.
    ''' </summary>
    Private Shared Function Id(bd As gestionseltefenEntities, codigo As String) As Integer
        Return bd.enumeraciones.First(Function(e) e.Codigo = codigo).idEnumeracion
    End Function

    ' Supplement sup of policy P+suffix of a new insurer (code = suffix), effective on the date given.
    Private Function NuevaPoliza(bd As gestionseltefenEntities, sup As Integer, efecto As Date, Optional cia As companias = Nothing) As polizassg
        ' Every supplement of one instance shares NumeroPoliza "P"&sufijo, which is what lets
        ' supplement 1 supersede supplement 0. Agent and branch codes carry sup so two calls don't
        ' repeat them, and passing cia keeps both on one insurer instead of creating a second one
        ' with the same code.
        Dim p As New polizassg With {.NumeroPoliza = "P" & sufijo, .NumeroSuplemento = sup, .agentes = New agentes With {.Codigo = "A" & sufijo & sup, .Nombre = "Agente"},
            .companias = If(cia, New companias With {.Codigo = sufijo, .Nombre = "Compañía " & sufijo, .FechaAlta = efecto}), .ramos = New ramos With {.Codigo = "R" & sufijo & sup, .Descripcion = "Ramo"},
            .FechaEfecto = efecto, .FechaVencimiento = efecto.AddYears(1), .FechaIncorporacionPropuesta = efecto, .FechaModificacion = Now, .idTipoCobro = Id(bd, "TCO.A")}
        ' Only added to the context; the caller saves.
        bd.polizassg.AddObject(p)
        Return p
    End Function

    ' A cash receipt (TIPP.PE) of 100, billed unless told, whose policyholder's account is 43+suffix unless told.
    Private Function NuevoReciboContado(bd As gestionseltefenEntities, Optional defecto As String = "") As recibos
        ' Yesterday by the database clock, so the receipt is already in effect and billed (unless
        ' "SinFacturar") before today's payment date.
        Dim ayer = bd.AhoraMysql().Date.AddDays(-1)
        Dim p = NuevaPoliza(bd, 0, ayer)
        Dim t As New entidades With {.RazonSocial = "Tomador " & sufijo, .CIF = "B12345674", .VIP = True, .CuentaContable = If(defecto = "TomadorSinCuenta", Nothing, "43" & sufijo),
            .direcciones1 = New direcciones With {.Direccion = "Calle 1"}}
        ' Marks the entity as policyholder, whose account "43"&sufijo the posting is expected to
        ' debit.
        bd.entidadespolizas.AddObject(New entidadespolizas With {.polizassg = p, .entidades = t, .EsTomador = True})
        Dim r As New recibos With {.CodigoRecibo = "R" & sufijo, .NumeroRecibo = "1", .polizassg = p, .agentes = p.agentes, .idTipo = Id(bd, "TRC.E"), .idTipoPago = Id(bd, "TIPP.PE"),
            .FechaEfecto = ayer, .FechaVencimiento = ayer.AddYears(1), .FechaInicio = ayer, .FechaImpresionTalon = ayer, .FechaModificacion = Now,
            .TotalRecibo = 100, .PrimaNeta = 80, .TotalComision = 12, .FechaFacturacion = If(defecto = "SinFacturar", CType(Nothing, Date?), ayer)}
        bd.recibos.AddObject(r)
        ' Saved here so idRecibo holds its key when returned.
        bd.SaveChanges()
        Return r
    End Function

    ''' <summary>
    ''' The second call returns 0 because the receipt is already posted. The expected entry is one
    ''' of 100: debit 100 on "43"&amp;sufijo and credit 100 on "4400" followed by the insurer code,
    ''' which here is the suffix.
    ''' </summary>
    <Fact>
    Public Sub El_recibo_de_contado_pasa_de_la_compania_a_la_cuenta_del_tomador_una_sola_vez_y_toma_la_fecha_de_pago()
        Dim idRecibo As Integer
        Using bd = gestionseltefenEntities.NuevoContexto()
            idRecibo = NuevoReciboContado(bd).idRecibo
            Assert.Equal(1, recibos.ContabilizaRecibosContado(bd, {idRecibo}.ToList))
            Assert.Equal(0, recibos.ContabilizaRecibosContado(bd, {idRecibo}.ToList))
        End Using
        ' A fresh context reads what was committed, not the entities cached by the first one.
        Using bd = gestionseltefenEntities.NuevoContexto()
            Dim r = bd.recibos.First(Function(x) x.idRecibo = idRecibo)
            Assert.Equal(bd.AhoraMysql().Date, r.FechaPago.Value.Date)
            Dim a = ContabilidadTests.AsientosDe(bd, idRecibo).Single()
            Assert.Equal(100D, a.Importe)
            ' Compared as strings, "43…" sorts before "4400…" because '3' comes before '4', so the
            ' debit line is first.
            Assert.Equal({("43" & sufijo, 100D, 0D), ("4400" & sufijo, 0D, 100D)},
                         a.apuntes.OrderBy(Function(x) x.cuentas.NumeroCuenta).Select(Function(x) (x.cuentas.NumeroCuenta, x.Debe, x.Haber)).ToArray)
        End Using
    End Sub

    ''' <summary>
    ''' Each defect alone must leave the receipt untouched: nothing counted, no entry and no payment
    ''' date.
    ''' </summary>
    <Theory>
    <InlineData("SinFacturar")>
    <InlineData("TomadorSinCuenta")>
    Public Sub El_recibo_de_contado_espera_si_no_esta_facturado_o_su_tomador_no_tiene_cuenta(defecto As String)
        Using bd = gestionseltefenEntities.NuevoContexto()
            Dim r = NuevoReciboContado(bd, defecto)
            Assert.Equal(0, recibos.ContabilizaRecibosContado(bd, {r.idRecibo}.ToList))
            Assert.Empty(ContabilidadTests.AsientosDe(bd, r.idRecibo))
            Assert.Null(bd.recibos.First(Function(x) x.idRecibo = r.idRecibo).FechaPago)
        End Using
    End Sub

    ''' <summary>
    ''' Supersedes a policy effective ten days ago with supplement 1 effective today. The normal
    ''' case drops the old one on today's date with cause CABA.SUPL, a rejected supplement leaves it
    ''' live, and one already dropped keeps its own cause.
    ''' </summary>
    <Theory>
    <InlineData("")>
    <InlineData("Rechazado")>
    <InlineData("YaDeBaja")>
    Public Sub El_suplemento_nuevo_deja_de_baja_por_suplemento_al_que_sustituye(caso As String)
        Dim idAnterior, idSup As Integer, efecto = Today.AddDays(-10), nuevo = Today
        Using bd = gestionseltefenEntities.NuevoContexto()
            Dim anterior = NuevaPoliza(bd, 0, efecto)
            ' In a single-line If, both statements after the colon run only when the case is
            ' "YaDeBaja".
            If caso = "YaDeBaja" Then anterior.FechaBaja = efecto.AddDays(1) : anterior.idCausaBaja = Id(bd, "CABA.PGO")
            Dim sup = NuevaPoliza(bd, 1, nuevo, anterior.companias)
            sup.RechazoSuplemento = (caso = "Rechazado")
            ' This follow-up note on the new supplement is checked afterwards to survive the
            ' marking unchanged.
            sup.gestionespolizassg.Add(New gestionespolizassg With {.Fecha = Now, .idTipo = Id(bd, "TGP.OTRAS"), .Descripcion = "Suplemento pedido"})
            ' Saved first so both policies have keys and are in the database when the marking
            ' looks for the superseded one.
            bd.SaveChanges()
            idAnterior = anterior.idPoliza
            idSup = sup.idPoliza
            sup.MarcaSuplementoAnteriorSustituido(bd)
            bd.SaveChanges()
        End Using
        Using bd = gestionseltefenEntities.NuevoContexto()
            Assert.Equal("Suplemento pedido", bd.polizassg.First(Function(x) x.idPoliza = idSup).gestionespolizassg.Single().Descripcion)
            Dim a = bd.polizassg.First(Function(x) x.idPoliza = idAnterior)
            ' The flag is set even when the old policy was already dropped; only a rejected
            ' supplement leaves it false.
            Assert.Equal(caso <> "Rechazado", a.TieneSuplementoPosterior)
            Select Case caso
                Case ""
                    Assert.Equal(nuevo, a.FechaBaja.Value)
                    Assert.Equal(Id(bd, "CABA.SUPL"), a.idCausaBaja.Value)
                Case "Rechazado" : Assert.Null(a.FechaBaja)
                Case "YaDeBaja" : Assert.Equal(Id(bd, "CABA.PGO"), a.idCausaBaja.Value)
            End Select
        End Using
    End Sub
End Class
