' Two menu routines, each showing a splash screen while it works and, on any exception, closing
' the splash, logging the error and showing its message. One asks for a date range and an active
' company, exports that company's non-cancelled receipts billed in the range to an Excel file with
' currency columns and a totals row, and opens it. The other runs the accounting for receipts with
' a pending agent payment and reports how many entries were generated.
Imports System.Windows
Imports DevExpress.Xpf.Core
Imports tsWPF.AccesoDatosWPF
Imports tsWPF.Utilidades

Partial Public Class ProcesosYListados
    Public Shared Sub ListadoSobrecomisionesEF()
        Try
            Dim fi As Date?
            Dim ff As Date?
            Using cn = bdGestionSeltefen.gestionseltefenEntities.NuevoContextoCN
            ' Defaults offered in the dialog run from one month ago to now.
            fi = Now.AddMonths(-1)
            ff = Now


            ' Only companies with no FechaBaja are offered, sorted by name.
            Dim dp As New dxwIntervaloFechasCia(cn.companias.Where(Function(x) x.FechaBaja.HasValue = False).OrderBy(Function(x) x.Nombre).ToList, fi, ff, "Introduzca Datos", True)
            Dim dr = dp.ShowDialog
            If dr Then
                fi = dp.FechaInicial
                ' One day is added because the query uses a strict "<": a final date of 31 March
                ' becomes 1 April, so receipts billed during 31 March are included.
                ff = dp.FechaFinal.Value.AddDays(1)
                Dim idCia = dp.idCia

                DXSplashScreen.Show(Of tsWPF.SplashScreenJalberen)(WindowStartupLocation.CenterScreen)
                DXSplashScreen.SetState("Generando Listado ...")
                Dim fichero As String = tsl5.Utilidades.ObtieneFicheroNoExistente(Comun.RutaTemporal, "Sobrecomisiones-" & dp.FechaInicial.Value.Year.ToString, "xlsx")
                ' Receipts are linked to the company through their policy, and cancelled receipts
                ' (FechaBaja set) are excluded.
                Dim c1 = cn.recibos.Where(Function(r) r.polizassg.idCompania = idCia And r.FechaFacturacion >= fi And r.FechaFacturacion < ff And (r.FechaBaja.HasValue = False))

                ' The property order places the four amounts in columns C to F, which the
                ' formatting and totals below assume; rows are sorted by billing date, then
                ' receipt code.
                Dim l1 = c1.Select(Function(x) New With {x.CodigoRecibo, x.FechaFacturacion,
                                                         .TotalComision = x.TotalComision.Value, .Sobrecomision = x.Sobrecomision.Value,
                                                         .BaseComisionAgente = x.BaseComisionAgente.Value, .ComisionAgente = x.ComisionAgente.Value}).OrderBy(Function(x) x.FechaFacturacion).ThenBy(Function(y) y.CodigoRecibo).ToList


                Dim byteFichero As Byte() = l1.IEnumerableAExcel
                Using workbook As New DevExpress.Spreadsheet.Workbook()
                workbook.LoadDocument(byteFichero, DevExpress.Spreadsheet.DocumentFormat.Xlsx)
                Dim nfilafinal As Integer = 5

                workbook.Worksheets(0).Columns("C").NumberFormat = "#,##0.00 ""€"""
                workbook.Worksheets(0).Columns("D").NumberFormat = "#,##0.00 ""€"""
                workbook.Worksheets(0).Columns("E").NumberFormat = "#,##0.00 ""€"""
                workbook.Worksheets(0).Columns("F").NumberFormat = "#,##0.00 ""€"""

                ' Totals go in row Count+2: with a header in row 1 and ten receipts in rows 2 to
                ' 11, the totals land in row 12.
                workbook.Worksheets(0).Cells("C" & (l1.Count + 2).ToString).Value = l1.Sum(Function(x) x.TotalComision)
                workbook.Worksheets(0).Cells("D" & (l1.Count + 2).ToString).Value = l1.Sum(Function(x) x.Sobrecomision)
                workbook.Worksheets(0).Cells("E" & (l1.Count + 2).ToString).Value = l1.Sum(Function(x) x.BaseComisionAgente)
                workbook.Worksheets(0).Cells("F" & (l1.Count + 2).ToString).Value = l1.Sum(Function(x) x.ComisionAgente)

                IO.File.WriteAllBytes(fichero, workbook.SaveDocument(DevExpress.Spreadsheet.DocumentFormat.Xlsx))
                End Using
                ' The saved file is opened with the program Windows associates with xlsx.
                Process.Start(fichero)
                ' The splash is only shown once the dialog is accepted, so closing it here covers
                ' the normal path.
                DXSplashScreen.Close()
            End If
            End Using

        Catch ex As Exception
            If DXSplashScreen.IsActive Then DXSplashScreen.Close()
            FuncionesDinamicas.ErrorNoControladoAp("GeneraExcelProduccionEFSeltefen", ex)
            DXMessageBox.Show(ex.Message, "Error")
        End Try
    End Sub
    Public Shared Sub EstableceFechaPagoRecibosAG()
        Try
            DXSplashScreen.Show(Of tsWPF.SplashScreenJalberen)(WindowStartupLocation.CenterScreen)
            DXSplashScreen.SetState("Contabilizando recibos con Pago Agente pendientes ...")
            ' The returned count is the number of accounting entries, shown in the message below.
            Dim nCont = bdGestionSeltefen.recibos.ContabilizaRecibosPagoAG
            DXSplashScreen.Close()
            DXMessageBox.Show("Se han generado " & nCont.ToString & " asientos.", "Atención")

        Catch ex As Exception
            If DXSplashScreen.IsActive Then DXSplashScreen.Close()
            FuncionesDinamicas.ErrorNoControladoAp("EstableceFechaPagoRecibosAG", ex)
            DXMessageBox.Show(ex.Message, "Error")
        End Try
    End Sub
End Class
