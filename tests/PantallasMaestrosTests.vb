Imports bdGestionSeltefen

' Master screens (agents', insurers' and persons' addresses; quality departments) as their saves reach the data layer.
<Collection("BD")>
Public Class PantallasMaestrosTests
    ''' <summary>
    ''' A fresh tag for each test, used in the names and codes of the rows it creates.
    ''' </summary>
    Private ReadOnly sufijo As String = Guid.NewGuid().ToString("N").Substring(0, 8)

    Public Sub New(bd As BaseDatosPrueba)
    End Sub

    ' A town of a province of its own, as dxwMunicipios gives CodigoPoblacionTmp.
    Private Function Municipio(bd As gestionseltefenEntities) As municipios
        ' The province code is P plus 5 tag characters and the town code is M plus 7.
        Dim p As New provincias With {.CodigoProvincia = "P" & sufijo.Substring(0, 5), .Nombre = "Provincia " & sufijo}
        Dim m As New municipios With {.CodigoMunicipio = "M" & sufijo.Substring(0, 7), .Nombre = "Municipio " & sufijo, .provincias = p}
        bd.municipios.AddObject(m)
        bd.SaveChanges()
        Return m
    End Function

    <Fact>
    Public Sub Una_entidad_nueva_se_guarda_con_su_direccion_como_principal_y_el_codigo_postal_y_la_poblacion()
        Dim idEntidad As Integer, codMun As String
        Using bd = gestionseltefenEntities.NuevoContexto()
            codMun = Municipio(bd).CodigoMunicipio
            ' As ucEntidad leaves a new entity: its address among its addresses, the codes typed on the entity.
            Dim e As New entidades With {.RazonSocial = "Pérez, Ana " & sufijo, .CIF = "12345678Z", .CodigoPostalTmp = "46010", .CodigoPoblacionTmp = codMun}
            ' The address goes only into the entity's collection; nothing here marks it as the
            ' principal one.
            e.direcciones.Add(New direcciones With {.Domicilio = "Calle 1"})
            bd.entidades.AddObject(e)
            bd.SaveChanges()
            idEntidad = e.idEntidad
        End Using
        Using bd = gestionseltefenEntities.NuevoContexto()
            Dim e = bd.entidades.First(Function(x) x.idEntidad = idEntidad)
            ' After the save, that single address is the principal one and points back to the
            ' entity.
            Assert.Equal("Calle 1", e.DireccionPrincipal.Domicilio)
            Assert.Equal(idEntidad, e.DireccionPrincipal.idEntidad)
            ' The postal code comes from CodigoPostalTmp, the town from CodigoPoblacionTmp, and
            ' the province from the town's province.
            Assert.Equal({"46010", codMun, "P" & sufijo.Substring(0, 5)}, {e.DireccionPrincipal.CodigoPostal, e.DireccionPrincipal.CodigoMunicipio, e.DireccionPrincipal.CodigoProvincia})
            ' On reading, CodigoPostalTmp is filled from the principal address.
            Assert.Equal("46010", e.CodigoPostalTmp)
        End Using
    End Sub

    <Fact>
    Public Sub El_codigo_postal_de_un_agente_o_una_compania_llega_a_su_direccion_al_guardar()
        Dim idAgente As Integer, idCompania As Integer, codMun As String
        Using bd = gestionseltefenEntities.NuevoContexto()
            codMun = Municipio(bd).CodigoMunicipio
            ' The agent has no address; the company has one with postal code 28001.
            Dim a As New agentes With {.Nombre = "Agente " & sufijo, .Codigo = sufijo.Substring(0, 6), .CIF = "12345678Z"}
            Dim c As New companias With {.Nombre = "Compañía " & sufijo, .Codigo = "9" & sufijo.Substring(0, 3), .FechaAlta = Today, .direcciones = New direcciones With {.CodigoPostal = "28001"}}
            bd.agentes.AddObject(a)
            bd.companias.AddObject(c)
            bd.SaveChanges()
            idAgente = a.idAgente : idCompania = c.idCompania
        End Using
        Using bd = gestionseltefenEntities.NuevoContexto()
            ' Existing rows, unchanged but for the codes the screens' editors set.
            Dim a = bd.agentes.First(Function(x) x.idAgente = idAgente), c = bd.companias.First(Function(x) x.idCompania = idCompania)
            ' Loading fills the company's CodigoPostalTmp from its address.
            Assert.Equal("28001", c.CodigoPostalTmp)
            a.CodigoPostalTmp = "46010" : a.CodigoPoblacionTmp = codMun
            c.CodigoPostalTmp = "46020" : c.CodigoPoblacionTmp = codMun
            bd.SaveChanges()
        End Using
        Using bd = gestionseltefenEntities.NuevoContexto()
            Dim a = bd.agentes.First(Function(x) x.idAgente = idAgente), c = bd.companias.First(Function(x) x.idCompania = idCompania)
            ' The agent, saved with no address, now has one holding the codes that were set.
            Assert.Equal({"46010", codMun}, {a.direcciones.CodigoPostal, a.direcciones.CodigoMunicipio})
            ' The company's existing address takes the new codes, with the town reached through
            ' municipios.
            Assert.Equal({"46020", codMun}, {c.direcciones.CodigoPostal, c.direcciones.municipios.CodigoMunicipio})
        End Using
    End Sub

    <Fact>
    Public Sub Un_departamento_se_guarda_con_su_descripcion_su_responsable_y_sus_miembros()
        Dim idDep As Integer
        Using bd = gestionseltefenEntities.NuevoContexto()
            ' Needs the ADMINISTRADORES group to exist already in the database.
            Dim g = bd.gruposusuarios.First(Function(x) x.Nombre = "ADMINISTRADORES")
            Dim u = {"a", "b"}.Select(Function(n) New usuarios With {.Usuario = n & sufijo, .Nombre = "Usuario " & n & sufijo, .email = n & "@x.es", .SHA1Passwd = "x", .gruposusuarios = g}).ToList()
            ' u(0) is the department head and u(1) a member.
            Dim d As New departamentos With {.Descripcion = "Calidad " & sufijo, .usuarios = u(0)}
            d.departamentosmiembros.Add(New departamentosmiembros With {.usuarios = u(1)})
            bd.departamentos.AddObject(d)
            bd.SaveChanges()
            idDep = d.idDepartamentos
        End Using
        Using bd = gestionseltefenEntities.NuevoContexto()
            Dim d = bd.departamentos.First(Function(x) x.idDepartamentos = idDep)
            Assert.Equal({"Calidad " & sufijo, "Usuario a" & sufijo}, {d.Descripcion, d.usuarios.Nombre})
            Assert.Equal({"Usuario b" & sufijo}, d.departamentosmiembros.Select(Function(x) x.usuarios.Nombre))
            ' Deleted from its screen, it takes its members.
            bd.DeleteObject(d) : bd.SaveChanges()
            ' Counted with SQL on the table itself, so any member row left behind by the delete
            ' would show.
            Assert.Equal(0L, bd.ExecuteStoreQuery(Of Long)("SELECT COUNT(*) FROM departamentosmiembros WHERE idDepartamento = {0}", idDep).Single())
        End Using
    End Sub
End Class
