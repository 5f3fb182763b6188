Imports bdGestionSeltefen

' Round trips of the data layer on MariaDB: the schema is created from the model in the test database
' (GESTIONSELTEFEN_BD, or gestionseltefen_test on 127.0.0.1 with user gestion) and each test adds its own rows.
Public Class BaseDatosPrueba
    ''' <summary>
    ''' The two-argument If falls back to the local default only when GESTIONSELTEFEN_BD is Nothing.
    ''' </summary>
    Public Shared ReadOnly Cadena As String = If(Environment.GetEnvironmentVariable("GESTIONSELTEFEN_BD"),
        "server=127.0.0.1;port=3306;database=gestionseltefen_test;uid=gestion;pwd=gestion;Character Set=utf8")

    Public Sub New()
        ' The connection string is set before CreaBaseDatos, and every later NuevoContexto reads
        ' it. xUnit builds this fixture once for the whole collection.
        gestionseltefenEntities.CadenaConexion = Cadena
        gestionseltefenEntities.CreaBaseDatos(Cadena)
    End Sub
End Class

''' <summary>
''' Every class marked Collection("BD") shares one BaseDatosPrueba, and xUnit runs those classes one
''' after another rather than in parallel.
''' </summary>
<CollectionDefinition("BD")>
Public Class ColeccionBD
    Implements ICollectionFixture(Of BaseDatosPrueba)
End Class

<Collection("BD")>
Public Class DatosTests
    Private ReadOnly sufijo As String = Guid.NewGuid().ToString("N").Substring(0, 8)

    Public Sub New(bd As BaseDatosPrueba)
    End Sub

    ''' <summary>
    ''' Without a group, one named G plus the suffix is created. The user is always "u" plus the
    ''' suffix.
    ''' </summary>
    Private Function NuevoUsuario(bd As gestionseltefenEntities, Optional grupo As gruposusuarios = Nothing) As usuarios
        If grupo Is Nothing Then
            grupo = New gruposusuarios With {.Nombre = "G" & sufijo, .Descripcion = "Grupo " & sufijo}
            bd.gruposusuarios.AddObject(grupo)
        End If
        Dim u As New usuarios With {.Usuario = "u" & sufijo, .Nombre = "Usuario " & sufijo, .SHA1Passwd = "x", .gruposusuarios = grupo}
        bd.usuarios.AddObject(u)
        ' Saved so callers get idUsuario and idGrupobd filled in.
        bd.SaveChanges()
        Return u
    End Function

    <Fact>
    Public Sub El_contexto_abre_la_base_configurada_y_la_describe_en_bdga()
        Using bd = gestionseltefenEntities.NuevoContexto(False, False, True, Nothing, True, Nothing)
            ' This and the server check hold only when GESTIONSELTEFEN_BD is unset or points to
            ' the same server and database as the default.
            Assert.Equal("gestionseltefen_test", gestionseltefenEntities.bdga.DataBase)
            Assert.Equal("127.0.0.1", gestionseltefenEntities.bdga.Servidor)
            ' Up to 24 hours apart is accepted, allowing for a server in another time zone.
            Assert.True(Math.Abs((Utilidades.AhoraMysql(bd) - Now).TotalHours) < 24)
            Assert.Equal("usuarios", bd.usuarios.EntitySet.Name)
        End Using
    End Sub

    <Fact>
    Public Sub La_primera_conexion_a_una_base_que_no_existe_la_crea_con_vistas_y_semilla()
        ' Swaps only the database name for a new one that ends in the suffix, keeping server and
        ' credentials.
        Dim cadena = BaseDatosPrueba.Cadena.Replace("database=gestionseltefen_test", "database=gestionseltefen_nueva" & sufijo)
        Try
            ' The next NuevoContexto then connects to a database that does not exist yet, which
            ' the test expects it to create.
            gestionseltefenEntities.CadenaConexion = cadena
            Using bd = gestionseltefenEntities.NuevoContexto()
                ' The seeded enumeration shows the seed was loaded, and the query on
                ' vf_recibosextendidos shows the view exists and is empty.
                Assert.True(bd.enumeraciones.Any(Function(x) x.Codigo = "CONF.VERCL"))
                Assert.Empty(bd.vf_recibosextendidos.ToList)
            End Using
        Finally
            ' Connects through the mysql system database to drop the new one. Being in Finally,
            ' the drop happens even when an assertion fails.
            Using cn As New MySql.Data.MySqlClient.MySqlConnection(cadena.Replace("database=gestionseltefen_nueva" & sufijo, "database=mysql"))
                cn.Open()
                Call New MySql.Data.MySqlClient.MySqlCommand("DROP DATABASE IF EXISTS gestionseltefen_nueva" & sufijo, cn).ExecuteNonQuery()
            End Using
            ' Without this, later tests in the collection would connect to the dropped database.
            gestionseltefenEntities.CadenaConexion = BaseDatosPrueba.Cadena
        End Try
    End Sub

    <Fact>
    Public Sub Un_usuario_lee_su_grupo_y_los_menus_del_grupo_por_navegacion()
        Dim idUsuario As Integer
        Using bd = gestionseltefenEntities.NuevoContexto()
            Dim gm As New gruposmenus With {.Descripcion = "Menú " & sufijo}
            bd.gruposmenus.AddObject(gm)
            Dim g As New gruposusuarios With {.Nombre = "G" & sufijo, .gruposmenus = gm}
            bd.gruposusuarios.AddObject(g)
            ' The two menus are added in the reverse of their Orden, and they are saved by the
            ' SaveChanges inside NuevoUsuario.
            gm.menus.Add(New menus With {.Texto = "Pólizas", .Orden = 2, .MostrarEnPanel = True})
            gm.menus.Add(New menus With {.Texto = "Recibos", .Orden = 1, .MostrarEnPanel = True, .Accion = "<CLASE>FuncionesDinamicas</CLASE><SUB>AbrirAplicacion</SUB><PAR>ucRecibos</PAR>"})
            idUsuario = NuevoUsuario(bd, g).idUsuario
        End Using
        Using bd = gestionseltefenEntities.NuevoContexto()
            ' A new context, so the group and menus are loaded through navigation from the
            ' database rather than taken from objects already tracked.
            Dim u = bd.usuarios.First(Function(x) x.idUsuario = idUsuario)
            Assert.Equal("G" & sufijo, u.gruposusuarios.Nombre)
            ' Sorting by Orden puts Recibos (1) before Pólizas (2), the opposite of insertion
            ' order.
            Dim menus = u.gruposusuarios.gruposmenus.menus.OrderBy(Function(m) m.Orden).Select(Function(m) m.Texto).ToList()
            Assert.Equal({"Recibos", "Pólizas"}, menus)
            Dim idGrupoMenu = u.gruposusuarios.idGrupoMenu
            Assert.Equal(2, bd.menus.Where(Function(m) m.idGrupoMenu = idGrupoMenu AndAlso m.MostrarEnPanel).Count())
        End Using
    End Sub

    <Fact>
    Public Sub Los_permisos_suman_la_autorizacion_del_grupo_y_la_del_usuario()
        Using bd = gestionseltefenEntities.NuevoContexto()
            Dim u = NuevoUsuario(bd)
            ' A second user in the same group with no authorisation of its own; it is saved with
            ' the permission.
            Dim otro = New usuarios With {.Usuario = "o" & sufijo, .SHA1Passwd = "x", .idGrupobd = u.idGrupobd}
            bd.usuarios.AddObject(otro)
            Dim p As New permisos With {.Codigo = "AP.PRUEBA-" & sufijo, .permiso = "Prueba"}
            ' The group grants consult and print, while the user row below grants new and other.
            p.autorizacionesgrupos.Add(New autorizacionesgrupos With {.idGrupo = u.idGrupobd, .PermitirConsultas = True, .PermitirImpresiones = True})
            p.autorizacionesusuarios.Add(New autorizacionesusuarios With {.idUsuario = u.idUsuario, .PermitirNuevos = True, .OtrosPermisos = True})
            bd.permisos.AddObject(p)
            Dim inactivo As New permisos With {.Codigo = "AP.INACTIVO-" & sufijo, .activo = False}
            inactivo.autorizacionesgrupos.Add(New autorizacionesgrupos With {.idGrupo = u.idGrupobd, .PermitirConsultas = True})
            bd.permisos.AddObject(inactivo)
            bd.SaveChanges()

            ' For u the rights of the group and of the user add up. Modify and delete stay off
            ' because neither row grants them.
            Dim r = Utilidades.ObtienePermisos(bd, p.Codigo, u.idUsuario)
            Assert.True(r.Consultar And r.Nuevos And r.Impresion And r.Otros)
            Assert.False(r.Modificar Or r.Eliminar)
            ' The other user has only the group's rights.
            Dim rg = Utilidades.ObtienePermisos(bd, p.Codigo, otro.idUsuario)
            Assert.True(rg.Consultar And rg.Impresion)
            Assert.False(rg.Nuevos Or rg.Otros)
            ' The permission is also found by its id given as text.
            Assert.True(Utilidades.ObtienePermisos(bd, p.idPermiso.ToString(), u.idUsuario).Consultar)
            ' The inactive permission grants nothing, even with the group's consult flag set.
            Assert.False(Utilidades.ObtienePermisos(bd, inactivo.Codigo, u.idUsuario).Consultar)
            ' An unknown code gives a result with no rights rather than an exception.
            Assert.False(Utilidades.ObtienePermisos(bd, "AP.NO-EXISTE", u.idUsuario).Consultar)
            ' Deleted from ucPermiso, a permission takes its authorisations.
            Dim idP = p.idPermiso
            ' Deleting the permission also removes its group and user authorisations, which the
            ' check below confirms.
            bd.DeleteObject(p) : bd.SaveChanges()
            Assert.False(bd.autorizacionesgrupos.Any(Function(x) x.idPermiso = idP) Or bd.autorizacionesusuarios.Any(Function(x) x.idPermiso = idP))
        End Using
    End Sub

    <Fact>
    Public Sub Un_proceso_sin_permiso_lo_ve_todo_el_mundo_y_con_permiso_quien_tiene_la_consulta()
        ' Kept so the Finally can restore the shared session whatever the assertions do.
        Dim antes = Utilidades.dsc
        Try
            Using bd = gestionseltefenEntities.NuevoContexto()
                Dim u = NuevoUsuario(bd)
                Dim p As New permisos With {.Codigo = "AP.PROC-" & sufijo}
                p.autorizacionesusuarios.Add(New autorizacionesusuarios With {.idUsuario = u.idUsuario, .PermitirConsultas = True})
                Dim libre As New procesos With {.Descripcion = "Libre " & sufijo}
                Dim conPermiso As New procesos With {.Descripcion = "Con permiso " & sufijo, .permisos = p}
                bd.procesos.AddObject(libre) : bd.procesos.AddObject(conPermiso)
                bd.SaveChanges()
                ' With no session, a process without a permission gets every right, and one with a
                ' permission gets no consult right.
                Utilidades.dsc = Nothing
                Assert.True(libre.Permiso.Consultar And libre.Permiso.Eliminar And libre.Permiso.Otros)
                Assert.False(conPermiso.Permiso.Consultar)
                ' Signed in as u, who has only consult on that permission.
                Utilidades.dsc = New tsl5.Datos.DatosSesionCliente With {.idUsuario = u.idUsuario}
                Assert.True(conPermiso.Permiso.Consultar)
                Assert.False(conPermiso.Permiso.Nuevos)
            End Using
        Finally
            Utilidades.dsc = antes
        End Try
    End Sub

    <Fact>
    Public Sub Un_correo_queda_en_cola_con_su_adjunto()
        Using bd = gestionseltefenEntities.NuevoContexto()
            Dim cta As New cuentascorreo With {.Codigo = "C" & sufijo, .Email = "envios@empresa.example"}
            bd.cuentascorreo.AddObject(cta)
            bd.SaveChanges()
            ' The last two arguments come back as idAplicacion and CodigoAplicacion, and the code,
            ' which ends in the suffix, is used to find the queued mail.
            correos.GeneraRegistroCorreoConAdjunto(bd, "Asunto " & sufijo, "<p>Hola</p>", cta, New Byte() {1, 2, 3}, "a.pdf", "Adjunto", "cliente@correo.example", "", "", False, "", 7, "PRUEBA_" & sufijo)
        End Using
        Using bd = gestionseltefenEntities.NuevoContexto()
            Dim c = bd.correos.First(Function(x) x.CodigoAplicacion = "PRUEBA_" & sufijo)
            Assert.Equal("envios@empresa.example", c.Remitente)
            Assert.Equal(7, c.idAplicacion)
            Assert.True(c.CuerpoHTML)
            ' An empty FechaEnvio means the mail is still waiting to be sent.
            Assert.Null(c.FechaEnvio)
            ' The attachment's bytes are stored in the related ficheros row, while FicheroAdjunto
            ' keeps only the file name.
            Assert.Equal(New Byte() {1, 2, 3}, c.ficheros.Fichero)
            Assert.Equal("a.pdf", c.FicheroAdjunto)
        End Using
    End Sub
    <Fact>
    Public Sub CreaCuenta_crea_una_vez_y_marca_las_cuentas_finales()
        Using bd = gestionseltefenEntities.NuevoContexto()
            ' A 2030 exercise of its own, so the account count below sees only this test's
            ' accounts.
            Dim e As New ejercicioscontables With {.Descripcion = "E" & sufijo, .FechaInicio = #1/1/2030#, .FechaFin = #12/31/2030#, .FechaApertura = Now}
            bd.ejercicioscontables.AddObject(e)
            bd.SaveChanges()
            Dim c = cuentas.CreaCuenta(bd, e.idEjercicio, "4400000001", "RBOS A COBRAR", "")
            Assert.True(c.idCuenta > 0)
            Assert.True(c.EsCuentaFinal)
            ' A repeated number returns the same object, and the new description is ignored.
            Assert.Same(c, cuentas.CreaCuenta(bd, e.idEjercicio, "4400000001", "Otra", ""))
            ' A four-digit group account is not marked as final.
            Assert.False(cuentas.CreaCuenta(bd, e.idEjercicio, "4400", "Grupo", "").EsCuentaFinal)
            ' Two accounts: the repeated call added none.
            Assert.Equal(2, bd.cuentas.Count(Function(x) x.idEjercicio = e.idEjercicio))
        End Using
    End Sub

    <Fact>
    Public Sub EliminarRamo_pasa_las_polizas_al_ramo_nuevo_y_borra_el_anterior_y_CambiaCartera_mueve_la_cartera()
        Dim idAnt, idNue, idPol, idAg1, idAg2 As Integer
        Using bd = gestionseltefenEntities.NuevoContexto()
            Dim r1 As New ramos With {.Codigo = "R1" & sufijo, .Descripcion = "Ramo viejo"}
            Dim r2 As New ramos With {.Codigo = "R2" & sufijo, .Descripcion = "Ramo nuevo"}
            Dim a1 As New agentes With {.Codigo = "A1" & sufijo, .Nombre = "Agente uno"}
            Dim a2 As New agentes With {.Codigo = "A2" & sufijo, .Nombre = "Agente dos"}
            Dim cia As New companias With {.Codigo = "C" & sufijo, .Nombre = "Compañía", .FechaAlta = Today}
            Dim s1 As New subagentes With {.Codigo = "S" & sufijo}
            a1.subagentes.Add(s1)
            ' Policy on the old line and agent a1, with a1's subagent s1.
            Dim p As New polizassg With {.NumeroPoliza = "P" & sufijo, .ramos = r1, .agentes = a1, .subagentes = s1, .companias = cia, .FechaEfecto = Today, .FechaVencimiento = Today.AddYears(1)}
            bd.polizassg.AddObject(p)
            bd.ramos.AddObject(r2)
            bd.agentes.AddObject(a2)
            bd.SaveChanges()
            idAnt = r1.idRamo : idNue = r2.idRamo : idPol = p.idPoliza : idAg1 = a1.idAgente : idAg2 = a2.idAgente
            ' Replacing a line with itself is refused, and nothing changes.
            Assert.False(ramos.EliminarRamo(bd, idAnt, idAnt))
            ' Moves the policy to r2 and deletes r1.
            Assert.True(ramos.EliminarRamo(bd, idAnt, idNue))
        End Using
        ' Works by agent codes and opens its own context. A repeat between the same codes returns
        ' False.
        Assert.True(agentes.CambiaCarteraAgente("A1" & sufijo, "A2" & sufijo))
        Assert.False(agentes.CambiaCarteraAgente("A1" & sufijo, "A2" & sufijo))
        Using bd = gestionseltefenEntities.NuevoContexto()
            Assert.False(bd.ramos.Any(Function(x) x.idRamo = idAnt))
            Dim p = bd.polizassg.First(Function(x) x.idPoliza = idPol)
            Assert.Equal(idNue, p.idRamo)
            Assert.Equal(idAg2, p.idAgente)
            ' The subagent is cleared because s1 belongs to the old agent.
            Assert.Null(p.idSubAgente)
            ' The old agent is left with a discharge date.
            Assert.True(bd.agentes.First(Function(x) x.idAgente = idAg1).FechaBaja.HasValue)
        End Using
    End Sub

    <Fact>
    Public Sub Las_claves_ajenas_tienen_su_columna_con_el_nombre_del_programa()
        Dim columnas As New List(Of String)
        Using cn As New MySql.Data.MySqlClient.MySqlConnection(BaseDatosPrueba.Cadena)
            cn.Open()
            ' CONVERT to utf8mb4 makes every row readable with GetString. The three table names go
            ' in as parameters.
            Using cmd As New MySql.Data.MySqlClient.MySqlCommand("SELECT CONVERT(CONCAT(TABLE_NAME, '.', COLUMN_NAME) USING utf8mb4) FROM information_schema.COLUMNS WHERE TABLE_SCHEMA = DATABASE() AND TABLE_NAME IN (@a, @b, @c)", cn)
                cmd.Parameters.AddWithValue("@a", "detallesamortizacionrecibos")
                cmd.Parameters.AddWithValue("@b", "movimientoscaja")
                cmd.Parameters.AddWithValue("@c", "liquidacionesagenterecibos")
                Using rd = cmd.ExecuteReader()
                    ' Lowercased so the Contains checks below do not depend on how the server
                    ' reports name case.
                    While rd.Read() : columnas.Add(rd.GetString(0).ToLowerInvariant) : End While
                End Using
            End Using
        End Using
        Assert.Contains("detallesamortizacionrecibos.idamortizacion", columnas)
        Assert.Contains("liquidacionesagenterecibos.idliquidacionesagente", columnas)
        ' No column of these tables may contain "_id" in its name.
        Assert.DoesNotContain(columnas, Function(c) c.Contains("_id"))
        Assert.Contains("movimientoscaja.idmovimientocierre", columnas)
    End Sub

    <Fact>
    Public Sub La_conciliacion_marca_los_apuntes_y_movimientos_en_la_actual_y_respeta_los_de_otra()
        Dim idActual, idOtra, idA1, idA2, idM1, idEjercicio As Integer
        Using bd = gestionseltefenEntities.NuevoContexto()
            Dim u = NuevoUsuario(bd)
            Dim e As New ejercicioscontables With {.Descripcion = "E" & sufijo, .FechaInicio = #1/1/2031#, .FechaFin = #12/31/2031#, .FechaApertura = Now}
            ' A final bank account added to the exercise, which is saved with it.
            Dim cta As New cuentas With {.NumeroCuenta = "5720000001", .Denominacion = "Banco " & sufijo, .EsCuentaFinal = True}
            e.cuentas.Add(cta)
            Dim caja As New cajas With {.Codigo = "K" & sufijo, .Descripcion = "Banco " & sufijo, .IBAN = "ES00" & sufijo, .CuentaContable = "5720000001"}
            ' Two reconciliations, January (otra) and February (actual); both use idCaja 0.
            Dim otra As New conciliacionesbancarias With {.idCaja = 0, .Mes = "Enero", .Año = "2031", .FechaConciliacion = Now, .FechaFin = #1/31/2031#}
            Dim actual As New conciliacionesbancarias With {.idCaja = 0, .Mes = "Febrero", .Año = "2031", .FechaConciliacion = Now, .FechaFin = #2/28/2031#}
            bd.cajas.AddObject(caja) : bd.conciliacionesbancarias.AddObject(otra) : bd.conciliacionesbancarias.AddObject(actual)
            Dim apertura As New asientos With {.Fecha = #1/1/2031#, .FechaIntroduccion = Now, .Tipo = tiposasientos.Apertura, .usuarios = u, .ejercicioscontables = e}
            Dim a1 As New apuntes With {.Concepto = "Uno", .Debe = 50D, .cuentas = cta}
            ' a2 starts reconciled in January, while a1 is in no reconciliation.
            Dim a2 As New apuntes With {.Concepto = "Dos", .Debe = 20D, .cuentas = cta, .conciliacionesbancarias = otra}
            apertura.apuntes.Add(a1) : apertura.apuntes.Add(a2)
            bd.asientos.AddObject(apertura)
            ' A regularisation entry, so AsientoRegularizacion has an entry of that type to find
            ' later.
            bd.asientos.AddObject(New asientos With {.Fecha = #12/31/2031#, .FechaIntroduccion = Now, .Tipo = tiposasientos.Regularizacion, .usuarios = u, .ejercicioscontables = e})
            Dim ext As New extractosbancarios With {.cajas = caja, .idUsuario = u.idUsuario, .FechaInicial = #2/1/2031#, .FechaFinal = #2/28/2031#, .FechaLectura = Now}
            ' A single bank movement of 50 inside February, on the statement below.
            Dim m1 As New movimientosbancarios With {.Importe = 50, .FechaOperacion = #2/3/2031#, .FechaValor = #2/3/2031#}
            ext.movimientosbancarios.Add(m1)
            bd.extractosbancarios.AddObject(ext)
            bd.SaveChanges()
            ' The ids are kept so each later step reloads the rows in a fresh context.
            idActual = actual.idconciliacion : idOtra = otra.idconciliacion : idA1 = a1.idApunte : idA2 = a2.idApunte : idM1 = m1.idMovimientoBancario : idEjercicio = e.idEjercicio
        End Using
        Using bd = gestionseltefenEntities.NuevoContexto()
            Dim actual = bd.conciliacionesbancarias.First(Function(x) x.idconciliacion = idActual)
            Dim a1 = bd.apuntes.First(Function(x) x.idApunte = idA1), a2 = bd.apuntes.First(Function(x) x.idApunte = idA2)
            Dim m1 = bd.movimientosbancarios.First(Function(x) x.idMovimientoBancario = idM1)
            ' Conciliado and ConciliadoEn are read after setting the reconciliation being edited.
            ' a2 reports January because it already belongs to another reconciliation.
            For Each a In {a1, a2} : a.ConciliacionActual_TMP = actual : Next
            m1.ConciliacionActual_TMP = actual
            Assert.False(a1.Conciliado)
            Assert.Null(a1.ConciliadoEn)
            Assert.True(a2.Conciliado)
            Assert.Equal("Enero 2031", a2.ConciliadoEn)
            a1.Conciliado = True : m1.Conciliado = True : a2.Conciliado = False
            ' Just after it is marked, a1.ConciliadoEn is still Nothing; after saving and
            ' reloading, m1 reports "Febrero 2031".
            Assert.Null(a1.ConciliadoEn)
            bd.SaveChanges()
        End Using
        Using bd = gestionseltefenEntities.NuevoContexto()
            Assert.Equal(idActual, bd.apuntes.First(Function(x) x.idApunte = idA1).idConciliacion)
            ' Unmarking a2 while editing February leaves it in January.
            Assert.Equal(idOtra, bd.apuntes.First(Function(x) x.idApunte = idA2).idConciliacion)
            Dim m1 = bd.movimientosbancarios.First(Function(x) x.idMovimientoBancario = idM1)
            Assert.Equal(idActual, m1.idConciliacion)
            Assert.Equal("Febrero 2031", m1.ConciliadoEn)
            m1.ConciliacionActual_TMP = bd.conciliacionesbancarias.First(Function(x) x.idconciliacion = idActual)
            ' Unmarked under the current reconciliation, m1 loses its idConciliacion on save.
            m1.Conciliado = False
            bd.SaveChanges()
        End Using
        Using bd = gestionseltefenEntities.NuevoContexto()
            Assert.Null(bd.movimientosbancarios.First(Function(x) x.idMovimientoBancario = idM1).idConciliacion)
            Dim e = bd.ejercicioscontables.First(Function(x) x.idEjercicio = idEjercicio)
            ' AsientoApertura finds the opening entry with its two lines.
            Assert.Equal(2, e.AsientoApertura.apuntes.Count)
            Assert.Equal(tiposasientos.Regularizacion, e.AsientoRegularizacion.Tipo)
            Dim ap = e.AsientoApertura
            ' Fills the Tmp fields read below: the exercise description, and each line's account
            ' number and name.
            ap.RellenaCuentaTmp()
            Assert.Equal("E" & sufijo, ap.EjercicioTmp)
            Assert.All(ap.apuntes, Sub(x) Assert.Equal("5720000001", x.NumeroCuentaTmp))
            Assert.All(ap.apuntes, Sub(x) Assert.Equal("Banco " & sufijo, x.DescripcionCuentaTmp))
        End Using
    End Sub

    <Fact>
    Public Sub La_poliza_avisa_a_la_pantalla_solo_de_los_datos_del_tomador_que_cambiaron()
        ' A policy outside any context, starting with postcode 14001 and town Córdoba.
        Dim p As New polizassg With {.CodigoPostalTomadorTmp = "14001", .PoblacionTomadorTmp = "Córdoba"}
        Dim avisos As New List(Of String)
        AddHandler p.PropertyChanged, Sub(s, e) avisos.Add(e.PropertyName)
        p.PoblacionTomadorTmp = "Montoro" : p.ProvinciaTomadorTmp = "Córdoba" : p.CodigoPoblacionTomadorTmp = "14043"
        p.RefrescaDatosTomadorTMP()
        ' The setters raise nothing themselves: the list holds exactly one name per changed field
        ' after the refresh. It is sorted so the order in which they were raised does not matter.
        Assert.Equal({"CodigoPoblacionTomadorTmp", "PoblacionTomadorTmp", "ProvinciaTomadorTmp"}, avisos.OrderBy(Function(x) x))
        avisos.Clear()
        ' With nothing changed since the last refresh, no notification is raised.
        p.RefrescaDatosTomadorTMP()
        Assert.Empty(avisos)
        ' Only the postcode changes, so only its name is reported.
        p.CodigoPostalTomadorTmp = "14600"
        p.RefrescaDatosTomadorTMP()
        Assert.Equal({"CodigoPostalTomadorTmp"}, avisos)
        avisos.Clear()
        p.RefrescaNombreSubAgente()
        Assert.Contains("idSubAgente", avisos)
        Dim r As New recibos
        Dim avisosRecibo As New List(Of String)
        AddHandler r.PropertyChanged, Sub(s, e) avisosRecibo.Add(e.PropertyName)
        r.RefrescaNombreSubAgente()
        ' The receipt reports "idSubagente", in a different case from the policy's "idSubAgente".
        Assert.Contains("idSubagente", avisosRecibo)
        Assert.Equal("AP.X", New permisos With {.CodigoPermiso = "AP.X"}.Codigo)
        Using bd = gestionseltefenEntities.NuevoContexto()
            ' The shared AhoraMysql and the context's own AhoraMysql agree to within a minute.
            Assert.True(Math.Abs((gestionseltefenEntities.AhoraMysql(bd) - bd.AhoraMysql()).TotalMinutes) < 1)
        End Using
    End Sub
End Class
