Imports bdGestionSeltefen

' Policy jobs of the data layer (the policy's documents to request, the check of dates of policies paid at the insurer, SEPA mandates), called as the screens call them.
<Collection("BD")>
Public Class PolizasTests
    ''' <summary>
    ''' Per-instance suffix joined to each number and code, so this test's rows don't clash with
    ''' other tests in the shared database.
    ''' </summary>
    Private ReadOnly sufijo As String = Guid.NewGuid().ToString("N").Substring(0, 8)

    ''' <summary>
    ''' Takes the database fixture only so xUnit provides it; there is nothing to set up.
    ''' </summary>
    Public Sub New(bd As BaseDatosPrueba)
    End Sub

    ' A policy numbered numero & sufijo with its own insurer (and branch and agent unless given), added to the context.
    Private Function NuevaPoliza(bd As gestionseltefenEntities, numero As String, Optional ramo As ramos = Nothing, Optional agente As agentes = Nothing) As polizassg
        ' numero goes into every code, so several policies of one test get distinct insurer,
        ' branch and agent codes. All share the dates 1/1/2030 to 1/1/2031 unless a test changes
        ' them.
        Dim p As New polizassg With {.NumeroPoliza = numero & sufijo, .FechaEfecto = #1/1/2030#, .FechaVencimiento = #1/1/2031#,
            .ramos = If(ramo, New ramos With {.Codigo = "R" & numero & sufijo}), .agentes = If(agente, New agentes With {.Codigo = "A" & numero & sufijo}),
            .companias = New companias With {.Codigo = "C" & numero & sufijo, .Nombre = "Cía " & numero, .FechaAlta = Today}}
        ' Only added to the context; the caller saves.
        bd.polizassg.AddObject(p)
        Return p
    End Function

    ''' <summary>
    ''' The branch's catalogue holds an active mandatory DNI, a document dropped in 2020 and an
    ''' active "Carnet", plus one document of another branch. The base policy must end with exactly
    ''' the two it was given, and the supplement with the branch's two active ones.
    ''' </summary>
    <Fact>
    Public Sub GeneraDocumentosASolicitar_pide_los_elegidos_o_en_suplementos_los_activos_del_ramo_sin_repetirlos()
        Dim idBase, idSupl, idDni, idTipo As Integer
        Using bd = gestionseltefenEntities.NuevoContexto()
            Dim tipo As New enumeraciones With {.Codigo = "DOCRAM." & sufijo, .Descripcion = "DNI", .gruposenumeraciones = New gruposenumeraciones With {.Grupo = "D" & sufijo}}
            Dim ramo As New ramos With {.Codigo = "R" & sufijo}
            Dim dni As New documentosasolicitar With {.ramos = ramo, .enumeraciones = tipo, .Documento = "DNI tomador", .Obligatorio = True}
            Dim retirado As New documentosasolicitar With {.ramos = ramo, .enumeraciones = tipo, .Documento = "Antiguo", .FechaBaja = #1/1/2020#}
            bd.documentosasolicitar.AddObject(dni) : bd.documentosasolicitar.AddObject(retirado)
            bd.documentosasolicitar.AddObject(New documentosasolicitar With {.ramos = ramo, .enumeraciones = tipo, .Documento = "Carnet"})
            bd.documentosasolicitar.AddObject(New documentosasolicitar With {.ramos = New ramos With {.Codigo = "O" & sufijo}, .enumeraciones = tipo, .Documento = "Otro ramo"})
            ' Saved so the documents have the ids passed in the chosen lists below.
            bd.SaveChanges()
            ' A new base policy gets the ones chosen in the dialog, which lists the retired ones too; choosing again adds none.
            Dim base = NuevaPoliza(bd, "P", ramo)
            documentospolizassg.GeneraDocumentosASolicitar(bd, base, New List(Of Integer) From {dni.idDocumento, retirado.idDocumento})
            ' Asking again for DNI must not add a second row, so the base keeps two documents.
            documentospolizassg.GeneraDocumentosASolicitar(bd, base, New List(Of Integer) From {dni.idDocumento})
            ' A new supplement gets every active one of its branch.
            Dim supl = NuevaPoliza(bd, "S", ramo)
            supl.NumeroSuplemento = 1
            ' Nothing stands for no choice from the dialog, here for a policy with
            ' NumeroSuplemento 1.
            documentospolizassg.GeneraDocumentosASolicitar(bd, supl, Nothing)
            bd.SaveChanges()
            idBase = base.idPoliza : idSupl = supl.idPoliza : idDni = dni.idDocumento : idTipo = tipo.idEnumeracion
        End Using
        Using bd = gestionseltefenEntities.NuevoContexto()
            ' Each requested row takes its description from the catalogue's Documento, along with
            ' its Obligatorio flag and its type's enumeration id, and starts with no file.
            Dim docs = bd.documentospolizassg.Where(Function(x) x.idPoliza = idBase).ToList()
            Assert.Equal({"Antiguo", "DNI tomador"}, docs.Select(Function(x) x.Descripcion).OrderBy(Function(x) x))
            Dim d = docs.First(Function(x) x.idDocumentoASolicitar = idDni)
            Assert.True(d.Obligatorio)
            Assert.Equal(idTipo, d.Tipo)
            Assert.Null(d.idFichero)
            Dim supl = bd.documentospolizassg.Where(Function(x) x.idPoliza = idSupl).ToList()
            Assert.Equal({"Carnet", "DNI tomador"}, supl.Select(Function(x) x.Descripcion).OrderBy(Function(x) x))
            ' The supplement's rows carry its supplement number, 1, and skip both the dropped
            ' "Antiguo" and the other branch's document.
            Assert.All(supl, Sub(x) Assert.Equal(1, x.NumeroSuplemento))
        End Using
    End Sub

    ''' <summary>
    ''' All policies start on 1/1/2030. V expires that same day, B was dropped on 12/31/2029 before
    ''' it starts, K was dropped on 6/1/2030 inside its term, and N has V's dates but is paid by
    ''' bank, so only B and V are expected.
    ''' </summary>
    <Fact>
    Public Sub ListadoPolizasCIAsFechasInexistentes_da_las_pagadas_en_compania_que_vencen_al_empezar_o_empiezan_tras_la_baja()
        Using bd = gestionseltefenEntities.NuevoContexto()
            Dim cia = bd.enumeraciones.First(Function(x) x.Codigo = "TIPP.CIA").idEnumeracion, banco = bd.enumeraciones.First(Function(x) x.Codigo = "TIPP.BA").idEnumeracion
            ' N has impossible dates but is paid through the bank.
            For Each x In {("V", #1/1/2030#, CType(Nothing, Date?), cia), ("B", #1/1/2031#, #12/31/2029#, cia), ("K", #1/1/2031#, #6/1/2030#, cia), ("N", #1/1/2030#, Nothing, banco)}
                Dim p = NuevaPoliza(bd, x.Item1)
                p.FechaVencimiento = x.Item2 : p.FechaBaja = x.Item3 : p.idTipoPago = x.Item4
            Next
            bd.SaveChanges()
            ' Only numbers ending in this suffix are kept, since other tests' policies in the same
            ' database can also be listed.
            Dim l = polizassg.ListadoPolizasCIAsFechasInexistentes(bd).Cast(Of polizassg)().Select(Function(p) p.NumeroPoliza).Where(Function(n) n.EndsWith(sufijo))
            ' Assert.Equal compares in order, so the listing must give B before V.
            Assert.Equal({"B" & sufijo, "V" & sufijo}, l)
        End Using
    End Sub

    ''' <summary>
    ''' Eight bank-paid policies of one user. X1 has its mandate, X2 is paid at the insurer, X3 is
    ''' dropped, X4 is superseded and X5 has no user, which leaves P1 for the agent with e-mail, P2
    ''' for its subagent and P3 for an agent without e-mail.
    ''' </summary>
    <Fact>
    Public Sub GeneraEmailsMandatosSinRecibir_reclama_a_cada_subagente_o_agente_las_polizas_por_banco_sin_mandato_del_usuario()
        Dim idUsuario As Integer
        Using bd = gestionseltefenEntities.NuevoContexto()
            Dim u As New usuarios With {.Usuario = "m" & sufijo, .SHA1Passwd = "x", .email = "yo" & sufijo & "@empresa.example", .gruposusuarios = New gruposusuarios With {.Nombre = "G" & sufijo}}
            bd.usuarios.AddObject(u)
            Dim banco = bd.enumeraciones.First(Function(x) x.Codigo = "TIPP.BA"), cia = bd.enumeraciones.First(Function(x) x.Codigo = "TIPP.CIA")
            Dim conCorreo As New agentes With {.Codigo = "A" & sufijo, .Email = "a" & sufijo & "@agentes.example"}
            Dim sub1 As New subagentes With {.Codigo = "S" & sufijo, .Email = "s" & sufijo & "@agentes.example"}
            conCorreo.subagentes.Add(sub1)
            Dim sinCorreo As New agentes With {.Codigo = "N" & sufijo}
            Dim polizas As New Dictionary(Of String, polizassg)
            For Each n In {"P1", "P2", "P3", "X1", "X2", "X3", "X4", "X5"}
                Dim p = NuevaPoliza(bd, n, agente:=If(n = "P3", sinCorreo, conCorreo))
                ' polizas.Count is read before the Add, so P1, P2 and P3 start on 1, 2 and 3
                ' January 2030, shown day-first as 01/01, 02/01 and 03/01 in the text.
                p.FechaEfecto = p.FechaEfecto.AddDays(polizas.Count) : p.usuarios = u : p.idTipoPago = banco.idEnumeracion : p.IBAN = "ES91" & sufijo
                polizas.Add(n, p)
            Next
            ' With a subagent set, P2's claim goes to the subagent's address instead of the
            ' agent's.
            polizas("P2").subagentes = sub1
            polizas("X1").FechaMandato = Today
            polizas("X2").idTipoPago = cia.idEnumeracion
            polizas("X3").FechaBaja = Today
            polizas("X4").TieneSuplementoPosterior = True
            polizas("X5").usuarios = Nothing
            ' Only P1 gets a policyholder, so the P2 and P3 lines end in a space with no name
            ' after it.
            Dim tomador As New entidades With {.RazonSocial = "Tomador " & sufijo, .direcciones1 = New direcciones}
            bd.entidadespolizas.AddObject(New entidadespolizas With {.polizassg = polizas("P1"), .entidades = tomador, .EsTomador = True})
            bd.SaveChanges()
            idUsuario = u.idUsuario
        End Using

        ' Called with the user's id only, after the data above has been saved and its context
        ' disposed.
        Dim texto = polizassg.GeneraEmailsMandatosSinRecibir(idUsuario)

        ' Lines are CRLF-separated. Each address is a heading followed by its policies, and agents
        ' without an address are gathered under "Sin dirección de correo".
        Assert.Equal($"Correo a a{sufijo}@agentes.example:|P1{sufijo} (01/01/2030) Tomador {sufijo}|Correo a s{sufijo}@agentes.example:|P2{sufijo} (02/01/2030) |Sin dirección de correo:|P3{sufijo} (03/01/2030) ",
                     texto.Replace(vbCrLf, "|"))
        Using bd = gestionseltefenEntities.NuevoContexto()
            ' Two mails are queued, one per address, each holding its policies, replying to the
            ' user's own e-mail and not yet sent.
            Dim enviados = bd.correos.Where(Function(c) c.Destinatario.StartsWith("a" & sufijo) OrElse c.Destinatario.StartsWith("s" & sufijo)).ToList()
            Assert.Equal(2, enviados.Count)
            Assert.Contains("P1" & sufijo, enviados.First(Function(c) c.Destinatario.StartsWith("a")).Cuerpo)
            Assert.Contains("P2" & sufijo, enviados.First(Function(c) c.Destinatario.StartsWith("s")).Cuerpo)
            Assert.All(enviados, Sub(c) Assert.Equal("yo" & sufijo & "@empresa.example", c.DireccionRespuesta))
            Assert.All(enviados, Sub(c) Assert.Null(c.FechaEnvio))
        End Using
        ' An id no user has matches no policy, so the result is the fixed message instead of
        ' mails.
        Assert.Equal("No hay pólizas con el mandato SEPA sin recibir.", polizassg.GeneraEmailsMandatosSinRecibir(-1))
    End Sub

    ''' <summary>
    ''' The policyholder's fields are copied to the policy's Tmp properties, including the
    ''' municipality code and name and the province reached through the address.
    ''' </summary>
    <Fact>
    Public Sub Los_datos_del_tomador_pasan_a_la_pantalla_y_al_listado_generico()
        Using bd = gestionseltefenEntities.NuevoContexto()
            Dim prov As New provincias With {.CodigoProvincia = "P" & sufijo, .Nombre = "Provincia " & sufijo}
            Dim muni As New municipios With {.CodigoMunicipio = "M" & sufijo, .Nombre = "Municipio " & sufijo, .provincias = prov}
            Dim t As New entidades With {.CIF = "NIF" & sufijo, .RazonSocial = "Tomador " & sufijo, .Email = "t@x.es", .Telefono1 = "957", .Telefono2 = "612", .idSexo = 2,
                .FechaNacimiento = #5/1/1980#, .FechaExpedicionCarnet = #5/1/2000#,
                .direcciones1 = New direcciones With {.Direccion = "Calle Mayor 1", .CodigoPostal = "14001", .municipios = muni}}
            Dim p = NuevaPoliza(bd, "T")
            p.Matricula = "1234ABC"
            bd.entidadespolizas.AddObject(New entidadespolizas With {.polizassg = p, .entidades = t, .EsTomador = True})
            bd.SaveChanges()

            p.RellenaDatosTmpTomador(t)
            Assert.Equal({"NIF" & sufijo, "Tomador " & sufijo, "t@x.es", "957", "612", "Calle Mayor 1", "14001", "M" & sufijo, "Municipio " & sufijo, "Provincia " & sufijo},
                         {p.CifTomadorTmp, p.RazonSocialTomadorTmp, p.EmailTomadorTmp, p.TelefonoTomador1Tmp, p.TelefonoTomador2Tmp, p.DomicilioTomadorTmp, p.CodigoPostalTomadorTmp,
                          p.CodigoPoblacionTomadorTmp, p.PoblacionTomadorTmp, p.ProvinciaTomadorTmp})
            Assert.Equal(2, p.idSexoTomadorTmp)
            Assert.Equal(#5/1/2000#, p.FechaCarnetTomadorTmp.Value)
            ' Passing Nothing blanks every Tmp field, dates included.
            p.RellenaDatosTmpTomador(Nothing)
            Assert.Null(p.CifTomadorTmp)
            Assert.Null(p.ProvinciaTomadorTmp)
            Assert.Null(p.FechaNacimientoTomadorTmp)

            ' The Tmp fields were just cleared, yet the listing still names the policyholder and
            ' CIF, so it does not depend on them. The insurer name "Cía T" is the one NuevaPoliza
            ' built from the number.
            Dim l = p.AListadoGenerico()
            Assert.Equal({"T" & sufijo, "Cía T", "Tomador " & sufijo, "NIF" & sufijo, "1234ABC"}, {l.NumeroPoliza, l.Compania, l.Tomador, l.CIFTomador, l.Matricula})
            Assert.Equal(#1/1/2031#, l.FechaVencimiento)
        End Using
    End Sub
End Class
