Imports bdGestionSeltefen

' Persons and companies as ucEntidad reads them through the data layer.
<Collection("BD")>
Public Class EntidadesTests
    ''' <summary>
    ''' A fresh tag for each test, placed in names and CIFs so this test's entities can be told
    ''' apart in the shared database.
    ''' </summary>
    Private ReadOnly sufijo As String = Guid.NewGuid().ToString("N").Substring(0, 8)

    Public Sub New(bd As BaseDatosPrueba)
    End Sub

    <Fact>
    Public Sub Las_relaciones_de_una_entidad_se_ven_con_la_otra_parte_desde_el_padre_y_desde_la_hija()
        Dim idHija As Integer
        Using bd = gestionseltefenEntities.NuevoContexto()
            ' Three entities, each given an empty address object.
            Dim e = {"Padre", "Hija", "Nieta"}.Select(Function(n) New entidades With {.RazonSocial = n & " " & sufijo, .CIF = n & sufijo, .direcciones1 = New direcciones}).ToList()
            ' entidades is the parent side and entidades1 the child side: Padre is over Hija, and
            ' Hija is over Nieta.
            bd.entidadesrelacionadas.AddObject(New entidadesrelacionadas With {.entidades = e(0), .entidades1 = e(1)})
            bd.entidadesrelacionadas.AddObject(New entidadesrelacionadas With {.entidades = e(1), .entidades1 = e(2)})
            bd.SaveChanges()
            idHija = e(1).idEntidad
        End Using
        Using bd = gestionseltefenEntities.NuevoContexto()
            Dim r = bd.entidades.First(Function(x) x.idEntidad = idHija).RelacionesEntreEntidades
            ' Seen from Hija, each relation lists its other party, Nieta first and then Padre.
            Assert.Equal({"Nieta " & sufijo, "Padre " & sufijo}, r.Select(Function(x) x.RazonSocial))
            Assert.Equal({"EsPadreDeLaOtra", "EsHijaDeLaOtra"}, r.Select(Function(x) x.TipoRelacion.ToString()))
            Assert.Equal("Padre" & sufijo, r(1).CIF)
            ' EntRel keeps the relation row itself, here Padre's row, whose child is Hija.
            Assert.Equal(idHija, r(1).EntRel.idEntidadHijo)
            ' Deleted from its screen (no policies nor claims), it takes its relations with the others.
            bd.DeleteObject(bd.entidades.First(Function(x) x.idEntidad = idHija)) : bd.SaveChanges()
            ' After the delete, no relation row names Hija on either side.
            Assert.False(bd.entidadesrelacionadas.Any(Function(x) x.idEntidadPadre = idHija OrElse x.idEntidadHijo = idHija))
        End Using
    End Sub
End Class
