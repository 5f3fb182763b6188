Imports bdGestionSeltefen

' The accounting jobs followed from their menu rows: what they take from the seed with First.
<Collection("BD")>
Public Class SeguimientoContabilidadTests

    Public Sub New(bd As BaseDatosPrueba)
    End Sub

    <Fact>
    Public Sub Las_pantallas_de_contabilidad_encuentran_en_la_semilla_lo_que_toman_con_First()
        Using bd = gestionseltefenEntities.NuevoContexto()
            ' A new fiscal year takes the first accounting company not dropped.
            Assert.True(bd.empresascontables.Any(Function(x) x.FechaBaja.HasValue = False))
            ' The chart of accounts: both journal listings print the CONTA.DIACUEN template.
            Assert.NotNull(bd.plantillas.First(Function(x) x.Codigo = "CONTA.DIACUEN").ficheros)
            ' The trial balance: the account level of each menu row is one the screen groups by (Substring fails on a longer one).
            Dim niveles = bdGestionSeltefen.cuentas.ListadoGruposCuentas.Cast(Of Integer).ToList
            Dim filas = bd.menus.Where(Function(m) m.Accion.Contains("<PAR>ucBalanceSumasYSaldos</PAR>")).ToList
            Assert.NotEmpty(filas)
            Assert.All(filas, Sub(m) Assert.Contains(CInt(tsWPF.Rutinas.Ttagi(m.Accion, "OPAR", "|")), niveles))
            ' The fiscal year's action 3 (BALSIT): each cell names a field GeneraInformeContable fills, at an address of its workbook's sheet,
            ' and each balance adds up accounts.
            Dim balsit = bd.informescontables.First(Function(x) x.Codigo = "BALSIT")
            Dim wb As New DevExpress.Spreadsheet.Workbook
            wb.LoadDocument(New IO.MemoryStream(balsit.ficheros.Fichero), DevExpress.Spreadsheet.DocumentFormat.Xlsx)
            Assert.NotEmpty(balsit.celdasinformescontables)
            For Each ce In balsit.celdasinformescontables
                Assert.Contains(ce.NombreCampo.ToLower, {"ejercicio", "ejercicioant", "totalsaldo", "totalsaldoejant"})
                wb.Worksheets(ce.Hoja).Cells(ce.Columna & ce.Fila.ToString).Value = 1
                If ce.NombreCampo.ToLower.StartsWith("totalsaldo") Then Assert.NotEmpty(ce.cuentasceldasinformescontables)
            Next
            ' The remittance and the bank returns post the bank side to the account in DATEMP.IBANR's ValorAlfabetico2.
            Assert.False(String.IsNullOrEmpty(bd.enumeraciones.First(Function(x) x.Codigo = "DATEMP.IBANR").ValorAlfabetico2))
        End Using
    End Sub

    ' The fiscal year's "genera asiento de regularización y de apertura" run again: the old closing entry is deleted with DeleteObject, its
    ' lines not loaded.
    <Fact>
    Public Sub Al_borrar_un_asiento_se_borran_sus_apuntes()
        Dim id As Integer
        Using bd = gestionseltefenEntities.NuevoContexto()
            Dim u As New usuarios With {.Usuario = Guid.NewGuid().ToString("N"), .SHA1Passwd = "x", .gruposusuarios = New gruposusuarios With {.Nombre = "G"}}
            bd.usuarios.AddObject(u)
            Dim ej = ejercicioscontables.AbreEjercicio(bd, New Date(2031, 5, 5))
            Dim c = cuentas.CreaCuenta(bd, ej.idEjercicio, "12900000", "Resultado del ejercicio", "")
            Dim a As New asientos With {.idUsuario = u.idUsuario, .Fecha = ej.FechaFin, .FechaIntroduccion = Now, .idEjercicio = ej.idEjercicio, .Tipo = tiposasientos.Cierre}
            a.apuntes.Add(New apuntes With {.idCuenta = c.idCuenta, .Debe = 1})
            bd.asientos.AddObject(a)
            bd.SaveChanges()
            id = a.idAsiento
        End Using
        Using bd = gestionseltefenEntities.NuevoContexto()
            bd.asientos.DeleteObject(bd.asientos.FirstOrDefault(Function(x) x.idAsiento = id))
            bd.GuardarCambios()
            Assert.False(bd.apuntes.Any(Function(x) x.idAsiento = id))
        End Using
    End Sub
End Class
