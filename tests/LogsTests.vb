Imports bdGestionSeltefen

' The change history a context with RegistraLogs writes, read back as ucEntidad reads it.
<Collection("BD")>
Public Class LogsTests
    ''' <summary>
    ''' A fresh tag for each test, used in the entity's name and CIF and in the logged user.
    ''' </summary>
    Private ReadOnly sufijo As String = Guid.NewGuid().ToString("N").Substring(0, 8)

    Public Sub New(bd As BaseDatosPrueba)
    End Sub

    ''' <summary>
    ''' Created through the plain context, which the second test shows writes no log, so any log
    ''' found comes from Modifica.
    ''' </summary>
    Private Function NuevaEntidad() As Integer
        Using bd = gestionseltefenEntities.NuevoContexto()
            Dim e As New entidades With {.RazonSocial = "Entidad " & sufijo, .CIF = "E" & sufijo, .direcciones1 = New direcciones With {.Direccion = "Calle Mayor 1", .CodigoPostal = "14001"}}
            bd.entidades.AddObject(e)
            bd.SaveChanges()
            Return e.idEntidad
        End Using
    End Function

    ''' <summary>
    ''' A single SaveChanges changes both the entity's phone and its main address's street, under
    ''' the flag given.
    ''' </summary>
    Private Sub Modifica(RegistraLogs As Boolean, idEntidad As Integer)
        Using bd = gestionseltefenEntities.NuevoContexto(RegistraLogs)
            Dim e = bd.entidades.First(Function(x) x.idEntidad = idEntidad)
            e.Telefono1 = "957 111 111"
            e.direcciones1.Direccion = "Calle Nueva 2"
            bd.SaveChanges()
        End Using
    End Sub

    <Fact>
    Public Sub Al_guardar_con_RegistraLogs_la_entidad_y_su_direccion_quedan_en_logs_como_las_lee_ucEntidad()
        ' The log row must carry the user set here.
        Utilidades.Usuario = "u" & sufijo
        Dim idEntidad = NuevaEntidad()
        Modifica(True, idEntidad)
        Using bd = gestionseltefenEntities.NuevoContexto()
            ' There is exactly one ENTIDADES row for this entity, found by its id.
            Dim lg As logs = (From x In bd.logs Where x.id = idEntidad And x.Tabla = "ENTIDADES").Single
            Assert.Equal("u" & sufijo, lg.Usuario)
            ' The log date is compared with the database server's clock, allowing five minutes.
            Assert.True(Math.Abs((lg.Fecha.Value - Utilidades.AhoraMysql(bd)).TotalMinutes) < 5)
            ' LogXML holds the serialized entity, already with the new phone.
            Dim ra As entidades = tsl5.Utilidades.deserializar(lg.LogXML, GetType(entidades))
            Assert.Equal(idEntidad, ra.idEntidad)
            Assert.Equal("957 111 111", ra.Telefono1)
            Assert.Equal("E" & sufijo, ra.CIF)
            ' The address's log points at the entity's log through idRelacionado.
            Dim lgDireccion As logs = (From x In bd.logs Where x.idRelacionado = lg.idLog And x.Tabla = "DIRECCIONES").Single
            Dim d As direcciones = tsl5.Utilidades.deserializar(lgDireccion.LogXML, GetType(direcciones))
            Assert.Equal(ra.idDireccionPrincipal, lgDireccion.id)
            Assert.Equal(ra.idDireccionPrincipal, d.idDireccion)
            Assert.Equal("Calle Nueva 2", d.Direccion)
            ' The unchanged postal code is in the snapshot too, so the whole row is serialized.
            Assert.Equal("14001", d.CodigoPostal)
        End Using
    End Sub

    <Fact>
    Public Sub Sin_RegistraLogs_no_se_escriben_logs()
        Dim idEntidad = NuevaEntidad()
        Modifica(False, idEntidad)
        Using bd = gestionseltefenEntities.NuevoContexto()
            Dim idDireccion = bd.entidades.First(Function(x) x.idEntidad = idEntidad).idDireccionPrincipal
            ' Neither the entity nor its address has any log row.
            Assert.False(bd.logs.Any(Function(x) (x.id = idEntidad And x.Tabla = "ENTIDADES") Or (x.id = idDireccion And x.Tabla = "DIRECCIONES")))
        End Using
    End Sub
End Class
