Imports bdGestionSeltefen
Imports DevExpress.Spreadsheet
Imports DevExpress.Xpf.Core
Imports tsWPF
Partial Public Class ucExcelConsejoCierreAno
    Inherits tsUserControl

    Private Sub ucExcelConsejoCierreAno_EjecutarAccion(sender As Object, e As DevExpress.Xpf.Bars.ItemClickEventArgs, idAccion As Integer) Handles Me.EjecutarAccion
        Select Case idAccion
            Case 1
                Try
                    ' CInt throws on empty or non-numeric text, and the Catch below then shows
                    ' that message; the year also names the file and filters both sheets.
                    Dim anyo As Integer = CInt(teAño.Text)
                    Dim savedialog As New Microsoft.Win32.SaveFileDialog()
                    savedialog.FileName = "Excel Consejo Cierre " & anyo.ToString & ".xlsx"
                    savedialog.Filter = "Archivo xlsx|*.xlsx"
                    savedialog.DefaultExt = ".xlsx"
                    ' ShowDialog returns a nullable Boolean, so cancelling or closing the dialog
                    ' (False or Nothing) skips the whole export.
                    If savedialog.ShowDialog() = True Then
                        If Not DXSplashScreen.IsActive Then DXSplashScreen.Show(Of SplashScreenJalberen)()
                        DXSplashScreen.SetState("Generando Excel ...")

                        ' Production of the year: the year's receipts not cancelled, split as vf_recibos_estadisticas does
                        ' into CARTERA (C) and EMISIÓN, the new production (P).
                        Dim lr = bd.vf_recibos_estadisticas.Where(Function(x) x.FechaBaja Is Nothing AndAlso x.FechaEfecto.Year = anyo).ToList
                        ' Companies and branches are loaded once into lists because the grouping
                        ' below runs in memory over lr; First throws if a receipt's id has no
                        ' match, ending the export through the Catch.
                        Dim lCias = bd.companias.ToList
                        Dim lRamos = bd.ramos.ToList
                        ' Receipts whose TipoProduccion is neither value still count in the totals
                        ' but in neither split, so the C and P columns need not add up to the
                        ' total.
                        Dim Cartera = Function(y As vf_recibos_estadisticas) y.TipoProduccion = "CARTERA"
                        Dim Emision = Function(y As vf_recibos_estadisticas) y.TipoProduccion = "EMISIÓN"
                        Dim Importe = Function(l As IEnumerable(Of vf_recibos_estadisticas)) l.Sum(Function(y) y.TotalRecibo)
                        ' Policies count distinct CiaNumeroPoliza values: receipts for policies A,
                        ' A and B give 3 receipts but 2 policies.
                        Dim Polizas = Function(l As IEnumerable(Of vf_recibos_estadisticas)) l.Select(Function(y) y.CiaNumeroPoliza).Distinct.Count
                        Dim porCia = lr.GroupBy(Function(x) x.idCompania).Select(Function(g) New TotalPorCia With {
                            .idCompania = g.Key, .NombreCompañia = lCias.First(Function(c) c.idCompania = g.Key).Nombre,
                            .TotalImporte = Importe(g), .NumeroRecibos = g.Count, .NumeroPolizas = Polizas(g),
                            .TotalImporteC = Importe(g.Where(Cartera)), .NumeroRecibosC = g.Count(Cartera), .NumeroPolizasC = Polizas(g.Where(Cartera)),
                            .TotalImporteP = Importe(g.Where(Emision)), .NumeroRecibosP = g.Count(Emision), .NumeroPolizasP = Polizas(g.Where(Emision))}).OrderBy(Function(x) x.NombreCompañia).ToList
                        ' Receipts are grouped by their branch's family; a branch with no family
                        ' gives a Nothing key, written as id 0 and an empty name, which sorts
                        ' first.
                        Dim porFamilia = lr.GroupBy(Function(x) lRamos.First(Function(r) r.idRamo = x.idRamo).enumeraciones).Select(Function(g) New TotalPorFamilia With {
                            .idFamilia = If(g.Key Is Nothing, 0, g.Key.idEnumeracion), .Familia = If(g.Key Is Nothing, "", g.Key.Descripcion),
                            .TotalImporte = Importe(g), .NumeroRecibos = g.Count, .NumeroPolizas = Polizas(g),
                            .TotalImporteC = Importe(g.Where(Cartera)), .NumeroRecibosC = g.Count(Cartera), .NumeroPolizasC = Polizas(g.Where(Cartera)),
                            .TotalImporteP = Importe(g.Where(Emision)), .NumeroRecibosP = g.Count(Emision), .NumeroPolizasP = Polizas(g.Where(Emision))}).OrderBy(Function(x) x.Familia).ToList

                        Using wb As New Workbook
                        ' The accounts section writes to Worksheets(1), so the workbook needs a
                        ' second sheet besides index 0.
                        wb.Worksheets.Add()
                        Dim ws = wb.Worksheets(0)
                        Dim fila = 0
                        ' Writes one row from column 0 rightwards at the zero-based row fila, then
                        ' moves fila down, so rows land in the order Escribe is called.
                        Dim Escribe = Sub(valores As Object())
                                          For k = 0 To valores.Length - 1
                                              ws.Cells(fila, k).Value = valores(k)
                                          Next
                                          fila += 1
                                      End Sub
                        Dim Cabecera = {"Importe", "Nº Recibos", "Nº Pólizas", "Importe Cartera", "Nº Recibos Cartera", "Nº Pólizas Cartera", "Importe Producción", "Nº Recibos Producción", "Nº Pólizas Producción"}
                        Escribe({"Compañía"}.Concat(Cabecera).ToArray)
                        For Each c In porCia
                            Escribe({c.NombreCompañia, c.TotalImporte, c.NumeroRecibos, c.NumeroPolizas, c.TotalImporteC, c.NumeroRecibosC, c.NumeroPolizasC, c.TotalImporteP, c.NumeroRecibosP, c.NumeroPolizasP})
                        Next
                        ' Leaves one empty row between the sections: with 3 companies, the header
                        ' is row 0, companies are rows 1 to 3, row 4 stays blank and the family
                        ' header goes in row 5.
                        fila += 1
                        Escribe({"Familia"}.Concat(Cabecera).ToArray)
                        For Each f In porFamilia
                            Escribe({f.Familia, f.TotalImporte, f.NumeroRecibos, f.NumeroPolizas, f.TotalImporteC, f.NumeroRecibosC, f.NumeroPolizasC, f.TotalImporteP, f.NumeroRecibosP, f.NumeroPolizasP})
                        Next
                        ' B, E and H are the three amount columns, because column A holds the name
                        ' and the nine headings follow it.
                        For Each l In {"B", "E", "H"}
                            ws.Columns(l).NumberFormat = "#,##0.00 ""€"""
                        Next

                        ' Second sheet: budget against balance before closing of the year's final income (7) and
                        ' expense (6) accounts, one section each under its title.
                        Dim ejercicio = bd.ejercicioscontables.First(Function(x) x.FechaInicio.Year = anyo)
                        ' Ordering by account number here carries over to both lists, so each
                        ' section lists its accounts in number order.
                        Dim cuentas = bd.cuentas.Where(Function(x) x.idEjercicio = ejercicio.idEjercicio AndAlso x.EsCuentaFinal).OrderBy(Function(x) x.NumeroCuenta).ToList
                        ' Only accounts starting with 7 or 6 are written; final accounts with any
                        ' other first digit are left out.
                        Dim ingresos = cuentas.Where(Function(x) x.NumeroCuenta.StartsWith("7")).ToList
                        Dim gastos = cuentas.Where(Function(x) x.NumeroCuenta.StartsWith("6")).ToList
                        wb.Worksheets(1).Cells("C1").Value = "INGRESOS"
                        wb.Worksheets(1).Cells("D1").Value = "Presupuestado"
                        wb.Worksheets(1).Cells("E1").Value = "Saldo antes de cierre"
                        RellenaSeccionExcel(wb, ingresos, 2, "")
                        ' Cells use 1-based A1 references: with 5 income accounts in rows 2 to 6,
                        ' row 7 stays blank, GASTOS goes in row 8 and expenses start at row 9.
                        wb.Worksheets(1).Cells("C" & (ingresos.Count + 3).ToString).Value = "GASTOS"
                        RellenaSeccionExcel(wb, gastos, ingresos.Count + 4, "")

                        ' The splash screen is closed before saving, so an error while saving is
                        ' shown through the Catch with no splash screen over the message.
                        DXSplashScreen.Close()
                        wb.SaveDocument(savedialog.FileName, DocumentFormat.Xlsx)
                        End Using
                        ' Runs after the Using block, so the file is already written and the
                        ' workbook disposed when the default program opens it.
                        System.Diagnostics.Process.Start(savedialog.FileName)
                    End If
                Catch ex As Exception
                    If DXSplashScreen.IsActive Then DXSplashScreen.Close()
                    DXMessageBox.Show(ex.Message, "Atención")
                End Try
        End Select
    End Sub

End Class
