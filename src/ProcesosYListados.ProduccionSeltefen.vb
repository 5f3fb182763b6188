' Builds an Excel summary of receipts per agent and subagent for a date range the user picks, then
' opens it. The user is asked for a range until they cancel or give both dates. Matching receipts
' are grouped and summed, exported to a workbook, given a totals row, saved under the temporary
' folder and launched. A splash screen is shown during generation and closed either at the end or
' in the error handler, which logs the exception and shows its message.
Imports System.Data.Entity
Imports System.IO
Imports System.Windows
Imports tsWPF
Imports DevExpress.Spreadsheet
Imports DevExpress.Spreadsheet.Export
Imports tsl5


Partial Public Class ProcesosYListados

    Public Shared Sub GeneraExcelProduccionEFSeltefen()
        Dim fechaDesde As Nullable(Of Date)
        Dim fechaHasta As Nullable(Of Date)
        Try
            Using bd As bdGestionSeltefen.gestionseltefenEntities = bdGestionSeltefen.gestionseltefenEntities.NuevoContextoCN(False, False, Nothing, True, Nothing)
            fechaDesde = Now.AddMonths(-1)
            fechaHasta = Now
            Dim intervalo As dxwIntervaloFechas
            Dim resultadoIntervalo As Nullable(Of Boolean)
            ' Shows the dialog again whenever the user accepts without both dates. Cancelling, or
            ' a dialog with no result, ends the loop.
            Do
                intervalo = New dxwIntervaloFechas(fechaDesde, fechaHasta, "Introduzca intervalo de Fechas", False, False)
                resultadoIntervalo = intervalo.ShowDialog()
            Loop Until Not resultadoIntervalo.GetValueOrDefault() OrElse (intervalo.FechaInicial.HasValue And intervalo.FechaFinal.HasValue)
            ' A Nothing result takes the False branch here, so nothing is generated.
            If resultadoIntervalo Then
                fechaDesde = intervalo.FechaInicial
                ' One day is added and the query uses <, so the end date is included. A range
                ' ending 31 March takes receipts dated before 1 April.
                fechaHasta = intervalo.FechaFinal.Value.AddDays(1)
                DevExpress.Xpf.Core.DXSplashScreen.Show(Of SplashScreenJalberen)(startupLocation:=WindowStartupLocation.CenterScreen)
                DevExpress.Xpf.Core.DXSplashScreen.SetState("Generando Listado ...")
                ' The name uses only the start date's year, so a range that spans two years is
                ' named after the first.
                Dim NombreFichero As String = tsl5.Utilidades.ObtieneFicheroNoExistente(Comun.RutaTemporal, $"ProduccionSeltefen-{intervalo.FechaInicial.Value.Year.ToString}", "xlsx")
                ' Grouping on both idAgente and idSubagente gives an agent separate rows for each
                ' subagent and for receipts without one.
                Dim numeroAgrupar = (From r In bd.recibos Where r.FechaEfecto >= fechaDesde And r.FechaEfecto < fechaHasta And r.enumeraciones1.ValorNumerico1 = 0 And (r.agentes.Codigo = "1" Or r.agentes.Codigo = "2") Group r By agsb = New With {r.idAgente, r.idSubagente} Into gr = Group)
                ' When the group has a subagent, its name is used in the label; otherwise the
                ' agent's name is. Rows are sorted by this text.
                Dim lista = (From x In numeroAgrupar Select New With {.Trabajador = x.gr.FirstOrDefault.agentes.Codigo & " - " & If(x.agsb.idSubagente.HasValue, x.gr.FirstOrDefault.subagentes.Nombre, x.gr.FirstOrDefault.agentes.Nombre), .Numero_Recibos = x.gr.Count, .Total_Recibos = (Aggregate y In x.gr Into Sum(y.TotalRecibo.Value)), .Total_Comision = (Aggregate y In x.gr Into Sum(y.TotalComision.Value)), .Seltefen_Comision_Total = Aggregate y In x.gr Into Sum(y.SeltefenComisionTotal.Value)}).OrderBy(Function(x) x.Trabajador).ToList

                Dim datos() As Byte = tsWPF.Utilidades.Varias.IEnumerableAExcel(lista)

                Using spreadsheetControl As Workbook = New Workbook()
                spreadsheetControl.LoadDocument(datos, DocumentFormat.Xlsx)
                ' The totals row goes at lista.Count + 2. With 5 groups, the sums are written to
                ' row 7, in columns B to E.
                spreadsheetControl.Worksheets(0).Cells($"B{(lista.Count + 2).ToString}").Value = (From x In lista Select x.Numero_Recibos).Sum
                spreadsheetControl.Worksheets(0).Cells($"C{(lista.Count + 2).ToString}").Value = (From x In lista Select x.Total_Recibos).Sum
                spreadsheetControl.Worksheets(0).Cells($"D{(lista.Count + 2).ToString}").Value = (From x In lista Select x.Total_Comision).Sum
                spreadsheetControl.Worksheets(0).Cells($"E{(lista.Count + 2).ToString}").Value = (From x In lista Select x.Seltefen_Comision_Total).Sum
                IO.File.WriteAllBytes(NombreFichero, spreadsheetControl.SaveDocument(DocumentFormat.Xlsx))
                End Using
                Process.Start(NombreFichero)
                DevExpress.Xpf.Core.DXSplashScreen.Close()
            End If
            End Using
        Catch ex As Exception
            ' The error may come before the splash was shown, so it is closed only when active.
            If DevExpress.Xpf.Core.DXSplashScreen.IsActive Then
                DevExpress.Xpf.Core.DXSplashScreen.Close()
            End If
            FuncionesDinamicas.ErrorNoControladoAp(NameOf(GeneraExcelProduccionEFSeltefen), ex)
            DevExpress.Xpf.Core.DXMessageBox.Show(ex.Message, "Error")
        End Try

    End Sub


End Class
