Imports bdGestionSeltefen

' Round trips of the data layer on MariaDB: the schema is created from the model in the test database
' (GESTIONSELTEFEN_BD, or gestionseltefen_test on 127.0.0.1 with user gestion) and each test adds its own rows.
Public Class BaseDatosPrueba
    Public Shared ReadOnly Cadena As String = If(Environment.GetEnvironmentVariable("GESTIONSELTEFEN_BD"),
        "server=127.0.0.1;port=3306;database=gestionseltefen_test;uid=gestion;pwd=gestion;Character Set=utf8")

    Public Sub New()
        gestionseltefenEntities.CadenaConexion = Cadena
        gestionseltefenEntities.CreaBaseDatos(Cadena, Environment.GetEnvironmentVariable("GESTIONSELTEFEN_BD_SINDATOS") Is Nothing)
    End Sub
End Class

<CollectionDefinition("BD")>
Public Class ColeccionBD
    Implements ICollectionFixture(Of BaseDatosPrueba)
End Class

<Collection("BD")>
Public Class DatosTests
    Private ReadOnly sufijo As String = Guid.NewGuid().ToString("N").Substring(0, 8)

    Public Sub New(bd As BaseDatosPrueba)
    End Sub

    Private Function NuevoUsuario(bd As gestionseltefenEntities, Optional grupo As gruposusuarios = Nothing) As usuarios
        If grupo Is Nothing Then
            grupo = New gruposusuarios With {.Nombre = "G" & sufijo, .Descripcion = "Grupo " & sufijo}
            bd.gruposusuarios.AddObject(grupo)
        End If
        Dim u As New usuarios With {.Usuario = "u" & sufijo, .Nombre = "Usuario " & sufijo, .SHA1Passwd = "x", .gruposusuarios = grupo}
        bd.usuarios.AddObject(u)
        bd.SaveChanges()
        Return u
    End Function

    <Fact>
    Public Sub El_contexto_abre_la_base_configurada_y_la_describe_en_bdga()
        Using bd = gestionseltefenEntities.NuevoContexto(False, False, True, Nothing, True, Nothing)
            Assert.Equal("gestionseltefen_test", gestionseltefenEntities.bdga.DataBase)
            Assert.Equal("127.0.0.1", gestionseltefenEntities.bdga.Servidor)
            Assert.True(Math.Abs((Utilidades.AhoraMysql(bd) - Now).TotalHours) < 24)
            Assert.Equal("usuarios", bd.usuarios.EntitySet.Name)
        End Using
    End Sub

    <Fact>
    Public Sub Un_usuario_lee_su_grupo_y_los_menus_del_grupo_por_navegacion()
        Dim idUsuario As Integer
        Using bd = gestionseltefenEntities.NuevoContexto()
            Dim gm As New gruposmenus With {.Descripcion = "Menú " & sufijo}
            bd.gruposmenus.AddObject(gm)
            Dim g As New gruposusuarios With {.Nombre = "G" & sufijo, .gruposmenus = gm}
            bd.gruposusuarios.AddObject(g)
            gm.menus.Add(New menus With {.Texto = "Pólizas", .Orden = 2, .MostrarEnPanel = True})
            gm.menus.Add(New menus With {.Texto = "Recibos", .Orden = 1, .MostrarEnPanel = True, .Accion = "<CLASE>FuncionesDinamicas</CLASE><SUB>AbrirAplicacion</SUB><PAR>ucRecibos</PAR>"})
            idUsuario = NuevoUsuario(bd, g).idUsuario
        End Using
        Using bd = gestionseltefenEntities.NuevoContexto()
            Dim u = bd.usuarios.First(Function(x) x.idUsuario = idUsuario)
            Assert.Equal("G" & sufijo, u.gruposusuarios.Nombre)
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
            Dim otro = New usuarios With {.Usuario = "o" & sufijo, .SHA1Passwd = "x", .idGrupobd = u.idGrupobd}
            bd.usuarios.AddObject(otro)
            Dim p As New permisos With {.Codigo = "AP.PRUEBA-" & sufijo, .permiso = "Prueba"}
            p.autorizacionesgrupos.Add(New autorizacionesgrupos With {.idGrupo = u.idGrupobd, .PermitirConsultas = True, .PermitirImpresiones = True})
            p.autorizacionesusuarios.Add(New autorizacionesusuarios With {.idUsuario = u.idUsuario, .PermitirNuevos = True, .OtrosPermisos = True})
            bd.permisos.AddObject(p)
            Dim inactivo As New permisos With {.Codigo = "AP.INACTIVO-" & sufijo, .activo = False}
            inactivo.autorizacionesgrupos.Add(New autorizacionesgrupos With {.idGrupo = u.idGrupobd, .PermitirConsultas = True})
            bd.permisos.AddObject(inactivo)
            bd.SaveChanges()

            Dim r = Utilidades.ObtienePermisos(bd, p.Codigo, u.idUsuario)
            Assert.True(r.Consultar And r.Nuevos And r.Impresion And r.Otros)
            Assert.False(r.Modificar Or r.Eliminar)
            Dim rg = Utilidades.ObtienePermisos(bd, p.Codigo, otro.idUsuario)
            Assert.True(rg.Consultar And rg.Impresion)
            Assert.False(rg.Nuevos Or rg.Otros)
            Assert.True(Utilidades.ObtienePermisos(bd, p.idPermiso.ToString(), u.idUsuario).Consultar)
            Assert.False(Utilidades.ObtienePermisos(bd, inactivo.Codigo, u.idUsuario).Consultar)
            Assert.False(Utilidades.ObtienePermisos(bd, "AP.NO-EXISTE", u.idUsuario).Consultar)
        End Using
    End Sub

    <Fact>
    Public Sub Un_correo_queda_en_cola_con_su_adjunto()
        Using bd = gestionseltefenEntities.NuevoContexto()
            Dim cta As New cuentascorreo With {.Codigo = "C" & sufijo, .Email = "envios@empresa.example"}
            bd.cuentascorreo.AddObject(cta)
            bd.SaveChanges()
            correos.GeneraRegistroCorreoConAdjunto(bd, "Asunto " & sufijo, "<p>Hola</p>", cta, New Byte() {1, 2, 3}, "a.pdf", "Adjunto", "cliente@correo.example", "", "", False, "", 7, "PRUEBA_" & sufijo)
        End Using
        Using bd = gestionseltefenEntities.NuevoContexto()
            Dim c = bd.correos.First(Function(x) x.CodigoAplicacion = "PRUEBA_" & sufijo)
            Assert.Equal("envios@empresa.example", c.Remitente)
            Assert.Equal(7, c.idAplicacion)
            Assert.True(c.CuerpoHTML)
            Assert.Null(c.FechaEnvio)
            Assert.Equal(New Byte() {1, 2, 3}, c.ficheros.Fichero)
        End Using
    End Sub
    <Fact>
    Public Sub CreaCuenta_crea_una_vez_y_marca_las_cuentas_finales()
        Using bd = gestionseltefenEntities.NuevoContexto()
            Dim e As New ejercicioscontables With {.Descripcion = "E" & sufijo, .FechaInicio = #1/1/2030#, .FechaFin = #12/31/2030#, .FechaApertura = Now}
            bd.ejercicioscontables.AddObject(e)
            bd.SaveChanges()
            Dim c = cuentas.CreaCuenta(bd, e.idEjercicio, "4400000001", "RBOS A COBRAR", "")
            Assert.True(c.idCuenta > 0)
            Assert.True(c.EsCuentaFinal)
            Assert.Same(c, cuentas.CreaCuenta(bd, e.idEjercicio, "4400000001", "Otra", ""))
            Assert.False(cuentas.CreaCuenta(bd, e.idEjercicio, "4400", "Grupo", "").EsCuentaFinal)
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
            Dim p As New polizassg With {.NumeroPoliza = "P" & sufijo, .ramos = r1, .agentes = a1, .subagentes = s1, .companias = cia, .FechaEfecto = Today, .FechaVencimiento = Today.AddYears(1)}
            bd.polizassg.AddObject(p)
            bd.ramos.AddObject(r2)
            bd.agentes.AddObject(a2)
            bd.SaveChanges()
            idAnt = r1.idRamo : idNue = r2.idRamo : idPol = p.idPoliza : idAg1 = a1.idAgente : idAg2 = a2.idAgente
            Assert.False(ramos.EliminarRamo(bd, idAnt, idAnt))
            Assert.True(ramos.EliminarRamo(bd, idAnt, idNue))
        End Using
        Assert.True(agentes.CambiaCarteraAgente(idAg1, idAg2))
        Assert.False(agentes.CambiaCarteraAgente(idAg1, idAg2))
        Using bd = gestionseltefenEntities.NuevoContexto()
            Assert.False(bd.ramos.Any(Function(x) x.idRamo = idAnt))
            Dim p = bd.polizassg.First(Function(x) x.idPoliza = idPol)
            Assert.Equal(idNue, p.idRamo)
            Assert.Equal(idAg2, p.idAgente)
            Assert.Null(p.idSubAgente)
            Assert.True(bd.agentes.First(Function(x) x.idAgente = idAg1).FechaBaja.HasValue)
        End Using
    End Sub
End Class
