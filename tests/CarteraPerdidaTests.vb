Imports bdGestionSeltefen
Imports DevExpress.Spreadsheet
Imports GestionSeltefen

' The lost-portfolio workbook (CarteraPerdida, called by ProcesosYListados.GeneraExcelCarteraPerdidaEF/EFAnt after
' their date dialogs), read back with the Spreadsheet stand-in. Each test's policies are cancelled in a year of its own.
<Collection("BD")>
Public Class CarteraPerdidaTests
    ''' <summary>
    ''' Shared across all instances and starting at 6000. Interlocked.Increment makes the
    ''' read-and-add atomic, so two instances built at the same time never get the same year; the
    ''' first instance gets 6001 and the next gets 6002.
    ''' </summary>
    Private Shared ultimoAño As Integer = 6000
    ''' <summary>
    ''' Eight hex characters of a new GUID, appended to codes and names. Rows of different tests
    ''' then never clash on codes, and the assertions can recognise this test's rows.
    ''' </summary>
    Private ReadOnly sufijo As String = Guid.NewGuid().ToString("N").Substring(0, 8)
    Private ReadOnly año As Integer = Threading.Interlocked.Increment(ultimoAño)

    ''' <summary>
    ''' Taking the collection fixture makes xUnit build BaseDatosPrueba, and so create the schema,
    ''' before this class runs. The parameter's value itself is not used.
    ''' </summary>
    Public Sub New(bd As BaseDatosPrueba)
    End Sub

    ''' <summary>
    ''' First throws if no enumeration has that code, so a code missing from the seed makes the
    ''' setup fail rather than leave an id of zero.
    ''' </summary>
    Private Shared Function Id(bd As gestionseltefenEntities, codigo As String) As Integer
        Return bd.enumeraciones.First(Function(e) e.Codigo = codigo).idEnumeracion
    End Function

    ''' <summary>
    ''' Built in memory only. These rows reach the database as part of the graph of the first
    ''' supplement that is saved.
    ''' </summary>
    Private Class Cartera
        Public Cia As companias, Ramo As ramos, Agente As agentes, Tomador As entidades
    End Class

    Private Function NuevaCartera(nombreCia As String) As Cartera
        ' The insurer code is the name's first letter plus the suffix's first four characters,
        ' e.g. "Aseguradora" with "1a2b3c4d" gives "A1a2b". The name keeps the whole suffix, and
        ' that is what column A is compared with.
        Dim c As New Cartera With {
            .Cia = New companias With {.Codigo = nombreCia.Substring(0, 1) & sufijo.Substring(0, 4), .Nombre = nombreCia & " " & sufijo, .FechaAlta = Today},
            .Ramo = New ramos With {.Codigo = "R" & sufijo, .Descripcion = "Hogar " & sufijo},
            .Agente = New agentes With {.Codigo = "A" & sufijo, .Nombre = "Agente " & sufijo},
            .Tomador = New entidades With {.RazonSocial = "Tomador " & sufijo, .CIF = "B12345674", .direcciones1 = New direcciones With {.Direccion = "Calle 3"}}}
        Return c
    End Function

    ' One supplement of a policy, cancelled on the given day (Nothing: in force) for the given cause.
    Private Function Suplemento(bd As gestionseltefenEntities, c As Cartera, numero As String, sup As Integer, baja As Date?, Optional causa As String = Nothing, Optional rechazado As Boolean = False) As polizassg
        ' Each supplement number moves the effect date one month: supplement 0 starts on 1 January
        ' of the previous year and supplement 1 on 1 February. Every supplement expires on 1
        ' January of the test year.
        Dim p As New polizassg With {.NumeroPoliza = numero & sufijo, .NumeroSuplemento = sup, .agentes = c.Agente, .companias = c.Cia, .ramos = c.Ramo, .BienesAsegurados = "Vivienda " & numero,
            .FechaEfecto = New Date(año - 1, 1, 1).AddMonths(sup), .FechaVencimiento = New Date(año, 1, 1), .FechaIncorporacionPropuesta = New Date(año - 1, 1, 1), .FechaModificacion = Now,
            .idTipoCobro = Id(bd, "TCO.A"), .FechaBaja = baja, .RechazoSuplemento = rechazado}
        ' Without a cause idCausaBaja stays unset, which gives the empty "Causa baja" expected for
        ' policy A.
        If causa IsNot Nothing Then p.idCausaBaja = Id(bd, causa)
        bd.polizassg.AddObject(p)
        ' Each supplement gets its own holder link, all to the same entidades row, whose name and
        ' CIF fill columns G and H.
        bd.entidadespolizas.AddObject(New entidadespolizas With {.polizassg = p, .entidades = c.Tomador, .EsTomador = True})
        ' Saved on each call so the generated ids exist before receipts and later supplements
        ' point at this one.
        bd.SaveChanges()
        Return p
    End Function

    Private Sub Recibo(bd As gestionseltefenEntities, p As polizassg, codigo As String, efecto As Date, total As Double, comision As Double)
        ' A TRC.C receipt valid for one year from its effect date, with net premium at 80% of the
        ' total (120 gives 96). Only the code, effect date, total and commission are read back
        ' from the workbook.
        bd.recibos.AddObject(New recibos With {.CodigoRecibo = codigo & sufijo, .polizassg = p, .agentes = p.agentes, .idTipo = Id(bd, "TRC.C"), .FechaEfecto = efecto, .FechaVencimiento = efecto.AddYears(1),
            .FechaInicio = efecto, .FechaImpresionTalon = efecto, .FechaModificacion = Now, .TotalRecibo = total, .PrimaNeta = total * 0.8, .TotalComision = comision})
        bd.SaveChanges()
    End Sub

    ' The values of the given cells of the first sheet ("" when empty).
    Private Shared Function Celdas(xlsx As Byte(), ParamArray refs As String()) As Object()
        Dim wb As New Workbook
        ' The generated bytes are parsed as XLSX into a fresh Workbook, and each A1-style
        ' reference is read from the first sheet. The assertions compare numbers as Double and
        ' dates as Date.
        wb.LoadDocument(xlsx, DocumentFormat.Xlsx)
        Return refs.Select(Function(r) wb.Worksheets(0).Cells(r).Value).ToArray
    End Function

    <Fact>
    Public Sub El_libro_tiene_una_fila_por_poliza_anulada_con_su_ultimo_suplemento_su_ultimo_recibo_y_los_totales()
        Using bd = gestionseltefenEntities.NuevoContexto()
            Dim c = NuevaCartera("Aseguradora")
            ' Supplement 0 of B is kept in s0 because both receipts hang on it, while the row is
            ' expected to come from supplement 1.
            Dim s0 = Suplemento(bd, c, "B", 0, New Date(año, 3, 1), "CABA.05N")
            ' A later cancellation, on 20 March with cause CABA.CIE, so this is the supplement
            ' whose date and cause column L and M must show.
            Suplemento(bd, c, "B", 1, New Date(año, 3, 20), "CABA.CIE")
            Recibo(bd, s0, "R1", New Date(año - 1, 1, 1), 100, 10)
            ' R2's effect date is one year after R1's, which makes R2, 120 and 12 the expected
            ' last receipt.
            Recibo(bd, s0, "R2", New Date(año, 1, 1), 120, 12)
            Suplemento(bd, c, "A", 0, New Date(año, 5, 5))
        End Using
        ' The period is the whole test year, so all three cancellations fall inside it.
        Dim x = CarteraPerdida.GeneraExcelCarteraPerdidaEF(New Date(año, 1, 1), New Date(año, 12, 31))
        ' ChrW(65 + i) turns 0..16 into the letters A..Q, giving the header cells A1 to Q1 for the
        ' 17 columns.
        Assert.Equal({"Compañía", "Número póliza", "Suplemento", "Ramo", "Agente", "Subagente", "Tomador", "CIF tomador", "Matrícula", "Bienes asegurados",
                      "Fecha efecto", "Fecha baja", "Causa baja", "Último recibo", "Efecto último recibo", "Total último recibo", "Comisión último recibo"},
                     Celdas(x, Enumerable.Range(0, 17).Select(Function(i) ChrW(65 + i) & "1").ToArray))
        ' Sorted by insurer and number; A has no receipt.
        Assert.Equal({"Aseguradora " & sufijo, "A" & sufijo, 0.0, "Hogar " & sufijo, "Tomador " & sufijo, "B12345674", "Vivienda A", New Date(año, 5, 5), "", "", ""},
                     Celdas(x, "A2", "B2", "C2", "D2", "G2", "H2", "J2", "L2", "N2", "P2", "Q2"))
        ' B at its last supplement counted, with the latest receipt of any supplement.
        Assert.Equal({"B" & sufijo, 1.0, New Date(año, 3, 20), "Anulado por la compañía (fichero EIAC)", "R2" & sufijo, New Date(año, 1, 1), 120.0, 12.0},
                     Celdas(x, "B3", "C3", "L3", "M3", "N3", "O3", "P3", "Q3"))
        ' The totals row sums P and Q over the data rows; only B has a receipt, so the sums are
        ' 120 and 12. B5 being empty shows there are exactly two data rows.
        Assert.Equal({"Total", 120.0, 12.0, ""}, Celdas(x, "O4", "P4", "Q4", "B5"))
    End Sub

    <Fact>
    Public Sub Solo_son_cartera_perdida_las_bajas_del_periodo_que_no_son_de_gestion_ni_suplementos_rechazados()
        Using bd = gestionseltefenEntities.NuevoContexto()
            Dim c = NuevaCartera("Mutua")
            ' INI is cancelled on the first day of the period and FIN on the last, so the expected
            ' rows show that both bounds are inclusive.
            Suplemento(bd, c, "INI", 0, New Date(año, 2, 1), "CABA.DES")
            Suplemento(bd, c, "FIN", 0, New Date(año, 2, 28), "CABA.VENCI")
            ' ANTES falls one day before the period and DESPUES one day after it, so neither may
            ' be listed.
            Suplemento(bd, c, "ANTES", 0, New Date(año, 1, 31))
            Suplemento(bd, c, "DESPUES", 0, New Date(año, 3, 1))
            Suplemento(bd, c, "VIGOR", 0, Nothing)
            ' A rejected supplement cancelled inside the period must still be left out.
            Suplemento(bd, c, "RECHAZO", 1, New Date(año, 2, 10), rechazado:=True)
            ' Each of these causes also falls inside the period and must be excluded; the policy
            ' number is the code after "CABA.", e.g. "SUPL".
            For Each causa In {"CABA.SUPL", "CABA.SUST", "CABA.DUP", "CABA.ER"}
                Suplemento(bd, c, causa.Substring(5), 0, New Date(año, 2, 15), causa)
            Next
        End Using
        Dim x = CarteraPerdida.GeneraExcelCarteraPerdidaEF(New Date(año, 2, 1), New Date(año, 2, 28))
        ' FIN sorts before INI by policy number, and the totals row follows at row 4, so exactly
        ' these two are listed.
        Assert.Equal({"FIN" & sufijo, "INI" & sufijo, "", "Total"}, Celdas(x, "B2", "B3", "B4", "O4"))
        ' April to December of this test's year holds no cancellations of this test or any other,
        ' and then no workbook is produced: Nothing comes back.
        Assert.Null(CarteraPerdida.GeneraExcelCarteraPerdidaEF(New Date(año, 4, 1), New Date(año, 12, 31)))
    End Sub
End Class
