Imports bdGestionSeltefen
Imports GestionSeltefen

' The seed (Sql/datos.sql) of a database the program creates, read as the jobs read it: the README's first user logs
' in and gets dxwInicio's menu, and the codes, rows and templates the jobs' non-WPF code looks up are there.
<Collection("BD")>
Public Class SemillaTests
    Private ReadOnly sufijo As String = Guid.NewGuid().ToString("N").Substring(0, 8)

    Public Sub New(bd As BaseDatosPrueba)
    End Sub

    ' README "First user": the INSERT it gives, then dxwInicio's log-in query and its hash of the password.
    Private Function PrimerUsuario(bd As gestionseltefenEntities) As usuarios
        bd.ExecuteStoreCommand("INSERT INTO usuarios (Usuario, Nombre, SHA1Passwd, idGrupobd, Escala) SELECT {0}, 'Administrador', SHA1(CONCAT('GarsaNor.', {1})), idGrupo, 1 FROM gruposusuarios WHERE Nombre = 'ADMINISTRADORES'", "admin" & sufijo, "clave" & sufijo)
        Dim ha = "admin" & sufijo, ha1 = tsl5.crypt.SHA1("GarsaNor." & "clave" & sufijo)
        Return bd.usuarios.Where(Function(u) u.Usuario = ha And u.SHA1Passwd = ha1 And u.FechaBaja = Nothing).ToList.Single
    End Function

    <Fact>
    Public Sub El_primer_usuario_ve_las_areas_arriba_y_cada_opcion_abre_una_pantalla_o_un_proceso_del_programa()
        Using bd = gestionseltefenEntities.NuevoContexto()
            Dim u = PrimerUsuario(bd)
            Dim idGrupoMenu = u.gruposusuarios.idGrupoMenu
            ' dxwInicio.GeneraGruposNavegacion, then GeneraElementosNavegacion for each group.
            Dim grupos = (From m In bd.menus Where m.idGrupoMenu = idGrupoMenu And m.MostrarEnPanel = True Order By m.Orden Select m).ToList
            Assert.Equal(12, grupos.Count)
            Assert.All(grupos, Sub(g) Assert.False(g.idMenuPadre.HasValue))
            Dim opciones As New List(Of menus)
            For Each g In grupos
                Dim id = g.idMenus
                opciones.AddRange((From m In bd.menus Where m.idMenuPadre = id And m.MostrarEnPanel = True Order By m.Orden Select m).ToList)
            Next
            Assert.Equal(bd.menus.Count(Function(m) m.idMenuPadre.HasValue), opciones.Count)
            Assert.Contains(opciones, Function(m) m.Accion.Contains("<PAR>ucConciliacionBancaria</PAR>"))
            Assert.Contains(opciones, Function(m) m.Accion.Contains("<SUB>GeneraExcelCarteraPerdidaEF</SUB>"))
            Assert.Contains(opciones, Function(m) m.Accion.Contains("<SUB>GeneraExcelCarteraPerdidaEFAnt</SUB>"))
            Dim programa = GetType(FuncionesDinamicas).Assembly
            For Each m In opciones
                Assert.True(Not m.idPermiso.HasValue OrElse Utilidades.ObtienePermisos(bd, m.idPermiso.ToString, u.idUsuario).Consultar, m.Texto)
                ' Comando.Execute: the class and its Sub; AbrirAplicacion builds PAR with its parameterless constructor.
                Dim clase = tsl5.Utilidades.FindType(tsl5.Utilidades.Ttagi(m.Accion, "CLASE"))
                Assert.True(clase IsNot Nothing AndAlso clase.Assembly Is programa AndAlso clase.GetMethod(tsl5.Utilidades.Ttagi(m.Accion, "SUB")) IsNot Nothing, m.Accion)
                Dim par = tsl5.Utilidades.Ttagi(m.Accion, "PAR")
                If par <> "" Then
                    ' Under Mono, which has no WPF, a screen may fail to load: it is there, but its constructors can't be read.
                    Try
                        Dim pantalla = programa.GetType("GestionSeltefen." & par, False)
                        Assert.True(pantalla IsNot Nothing AndAlso pantalla.GetConstructor({}) IsNot Nothing, m.Accion)
                    Catch ex As Exception When TypeOf ex Is TypeLoadException OrElse TypeOf ex Is IO.FileNotFoundException
                    End Try
                End If
            Next
            ' The options the screens convert: the agents' communications' generation type and the trial balance's account level.
            Dim tipo As recibos.TipoGeneracionEnum = tsl5.Utilidades.Ttagi(opciones.Single(Function(m) m.Accion.Contains("ucComunicacionesConAgentes")).Accion, "OPAR")
            Assert.Equal(recibos.TipoGeneracionEnum.Correo_Solicitud_Datos_Asegurados, tipo)
            Assert.All(opciones.Where(Function(m) m.Accion.Contains("ucBalanceSumasYSaldos")), Sub(m) Assert.True(CInt(tsWPF.Rutinas.Ttagi(m.Accion, "OPAR", "|")) > 0))
        End Using
    End Sub

    <Fact>
    Public Sub Los_codigos_que_leen_los_trabajos_tienen_sus_valores()
        Using bd = gestionseltefenEntities.NuevoContexto()
            Dim e = Function(c As String) bd.enumeraciones.First(Function(x) x.Codigo = c)
            ' The own network's and the insurers' production and the agent's portfolio: new business (0) and portfolio (1); the
            ' DGS returns take E, ES and EX as new business.
            Assert.Equal({0R, 0R, 0R, 1R}, {"TRC.E", "TRC.ES", "TRC.EX", "TRC.C"}.Select(Function(c) e(c).ValorNumerico1.Value))
            Assert.All(bd.enumeraciones.Where(Function(x) x.gruposenumeraciones.Grupo = "TEMAS").ToList, Sub(t) Assert.False(String.IsNullOrEmpty(t.ValorAlfabetico1)))
            Assert.True(e("CONF.VERIFACTU").Fecha1.HasValue)
            Assert.NotNull(e("DATEMP.CIF").ValorAlfabetico1)
            ' The claim action types: the recipients the screen switches on, each with its letter.
            Dim destinos = bd.enumeraciones.Where(Function(x) x.gruposenumeraciones.Grupo = "TGS-DEST").Select(Function(x) x.Codigo).ToList
            Assert.All(destinos, Sub(d) Assert.NotNull(bd.plantillas.First(Function(p) p.Codigo = d.Replace("TGS-DEST.", "TSG-DEST.")).Plantilla))
            Assert.Equal(5, destinos.Count)
            ' The actions a claim records when it is opened, closed and reopened, with the recipient its rows are checked by.
            For Each c In {"FESTRO", "FIN", "REAPERTURA"}
                Assert.True(bd.tiposgestionsiniestros.Any(Function(x) x.Codigo = c And x.idDestinatario.HasValue), c)
            Next
            ' The claims: a letter type per recipient, whose file the letter button merges.
            Assert.Equal(5, bd.tiposgestionsiniestros.Where(Function(x) x.TienePlantilla And x.ficheros.Fichero IsNot Nothing).Select(Function(x) x.idDestinatario).Distinct.Count)
            ' The claims: the groups its description picker lists by the claim's fault.
            For Each g In {"DESSIN", "DESSINCA", "DESSINCC"}
                Assert.True(bd.enumeraciones.Any(Function(x) x.gruposenumeraciones.Grupo = g), g)
            Next
            ' The policy correction, the DGS branches and the persons; the SME branches of the cooperatives' workbook.
            Assert.True(bd.ramos.Any(Function(x) x.Codigo = "1") And bd.ramos.Any(Function(x) x.Codigo = "9999") And bd.agentes.Any(Function(x) x.Codigo = "3"))
            Assert.Equal(3, bd.ramos.Count(Function(x) x.Codigo = "3-3" Or x.Codigo = "3-3-1" Or x.Codigo = "3-3-2"))
            Assert.Equal(0, bd.agentes.First(Function(x) x.Codigo = "3").LimiteCondicionesGenerales.Value) ' the commission recalculation reads it with .Value
            ' The policy screen's save reads its branch's family.
            Assert.All(bd.ramos.Where(Function(x) x.Codigo = "9999" Or x.Codigo.StartsWith("3-3")).ToList, Sub(r) Assert.StartsWith("FAMRAM.", r.enumeraciones.Codigo))
            ' The cross-selling: the SMS campaigns are numbered, as the screen numbers a new one after the highest.
            Assert.All(bd.enumeraciones.Where(Function(x) x.gruposenumeraciones.Grupo = "CAMPSMS").ToList, Sub(c) Assert.True(Integer.TryParse(c.Codigo.Split("."c)(1), Nothing), c.Codigo))
            ' The brokers' annual return's declarant section: the company's name.
            Assert.NotNull(e("DATEMP.RAZONSOCIAL").ValorAlfabeticoLargo)
            ' The DGS returns (the own offices), the Zurich bonus and the Patria Hispania receipts (the insurers they take by code).
            Assert.Equal(4, bd.agentes.Count(Function(x) x.Codigo = "1" Or x.Codigo = "2") + bd.companias.Count(Function(x) x.Codigo = "0013" Or x.Codigo = "0037"))
            ' The DGS statistics: one family for each order the RAMOS sheet reads; the annual return takes the life ones by their name.
            Dim familias = bd.enumeraciones.Where(Function(x) x.gruposenumeraciones.Grupo = "FAMDGS").ToList
            For Each orden In Enumerable.Range(1, 7).Concat(Enumerable.Range(12, 14))
                Assert.Equal(1, familias.Where(Function(f) f.ValorNumerico1 = orden).Count)
            Next
            Assert.All(familias.Where(Function(f) f.ValorNumerico1 >= 24), Sub(f) Assert.StartsWith("VIDA", f.Descripcion))
            ' The DGS returns, addresses: every province, in a community with its DGS code.
            Dim provincias = bd.provincias.ToList.Where(Function(p) p.CodigoProvincia.Length = 2 AndAlso IsNumeric(p.CodigoProvincia)).ToList
            Assert.Equal(Enumerable.Range(1, 52).Select(Function(n) n.ToString("00")), provincias.Select(Function(p) p.CodigoProvincia).OrderBy(Function(c) c))
            Dim sevilla = provincias.Single(Function(p) p.CodigoProvincia = "41")
            Assert.Equal(1.0, bd.enumeraciones.First(Function(x) x.idEnumeracion = sevilla.idCCAA).ValorNumerico1)
        End Using
    End Sub

    <Fact>
    Public Sub Los_errores_y_los_ficheros_de_companias_se_avisan_por_correo_y_los_grupos_de_plantillas_se_editan()
        Dim asunto = "Prueba " & sufijo
        Utilidades.GeneraRegistroCorreoExcepcion(New Exception(asunto), "SemillaTests", False, New Byte() {255, 216, 255})
        recibos.GeneraEmailRecibosIncorporados(New List(Of ReciboAIncorporar), Nothing, Nothing, Nothing, Nothing)
        Using bd = gestionseltefenEntities.NuevoContexto()
            Dim err = bd.correos.ToList.First(Function(c) c.Asunto.EndsWith(asunto))
            Assert.Equal(bd.enumeraciones.First(Function(x) x.Codigo = "CONF.EMAILERR").ValorAlfabetico1, err.Destinatario)
            ' The screenshot (tsWPF's ObtieneImagen gives a JPEG) goes as the mail's named attachment.
            Assert.Equal("Captura.jpg", err.FicheroAdjunto)
            Dim eiac = bd.enumeraciones.First(Function(x) x.Codigo = "CONF.EMAILEIAC").ValorAlfabetico1
            Assert.True(bd.correos.Any(Function(c) c.Destinatario = eiac))
            ' The insurer settlement payment mails its listing of the settlements paid to insurers to the accounting address.
            Assert.Contains("@", bd.enumeraciones.First(Function(x) x.Codigo = "CONF.EMAILCONTA").ValorAlfabeticoLargo)
            ' ucPlantillas: the groups whose permission lets the user edit them.
            Dim u = PrimerUsuario(bd)
            Assert.All(bd.enumeraciones.Where(Function(x) x.gruposenumeraciones.Grupo = "GRUPLA").ToList, Sub(g) Assert.True(Utilidades.ObtienePermisos(bd, g.Codigo, u.idUsuario).Modificar, g.Codigo))
        End Using
    End Sub

    <Fact>
    Public Sub Cada_plantilla_que_imprime_o_rellena_un_trabajo_esta_y_los_libros_tienen_sus_hojas()
        Using bd = gestionseltefenEntities.NuevoContexto()
            For Each c In {"FACTURASIVA", "FACTURACIVA", "LIQ.CIAS", "PAG.EXTORNOS", "CARSEGGER2", "GUIVICRES18", "GUIVICRES18_2", "ETI8X3", "DIFSUPLPOL", "IMPREPOLGEN", "RECIBO"}
                Dim pl = bd.plantillas.First(Function(p) p.Codigo = c)
                Assert.StartsWith(pl.Descripcion, Text.Encoding.UTF8.GetString(bdGestionSeltefen.Informes.ObtienePlantilla(bd, pl.idPlantilla)))
            Next
            For Each c In {"CR.CB.CL", "CR.CD.CL", "CR.CPE.CL", "IMPRECGEN", "IMPRECGENC"}
                Assert.NotEmpty(bd.plantillas.First(Function(p) p.Codigo = c).Plantilla)
            Next
            For Each libro In {("ESTDGS", {"VOLUMEN TOTAL", "COMPAÑÍAS V.T.", "COMPAÑÍAS N.P.", "RAMOS", "CC.AA."}), ("CMI", {"RECIBOS", "POLIZAS"}), ("POLAGEPLA", {"POLIZAS"})}
                Dim wb As New DevExpress.Spreadsheet.Workbook
                wb.LoadDocument(bd.plantillas.First(Function(p) p.Codigo = libro.Item1).ficheros.Fichero, DevExpress.Spreadsheet.DocumentFormat.Xlsx)
                For Each hoja In libro.Item2
                    wb.Worksheets(hoja).Cells("C5").Value = 1
                Next
            Next
            ' ucPlantillas opens each template with the editor of its group.
            Dim seeded = {"FACTURASIVA", "RECIBO", "CONTA.DIACUEN", "ESTDGS", "CR.CB.CL", "IMPRECGENC", "TSG-DEST.AGENTE", "TSG-DEST.compania"}
            Assert.Equal(seeded.Length, bd.plantillas.Count(Function(p) seeded.Contains(p.Codigo) AndAlso p.idGrupo.HasValue))
            Dim balance As New DevExpress.Spreadsheet.Workbook
            balance.LoadDocument(New IO.MemoryStream(bd.informescontables.First(Function(x) x.Codigo = "BALSIT").ficheros.Fichero), DevExpress.Spreadsheet.DocumentFormat.Xlsx)
            Assert.Equal(1, balance.Worksheets.Count)
        End Using
    End Sub
End Class
