' Builds a per-company production spreadsheet of receipts for a date range the user picks. A date
' dialog is shown until it is cancelled or both dates are filled in. The chosen range filters
' receipts, which are grouped by the company of their policy and summed into counts, amounts and
' commissions. That list becomes an xlsx workbook, a totals row is written under it, and the file
' is saved to a temporary path and opened. A splash screen covers the work and is closed on
' success or on error.
Imports System.Data.Objects.SqlClient
Imports System.IO
Imports bdGestionSeltefen
Imports bdGestionSeltefen.enumeraciones
Imports DevExpress.Spreadsheet
Imports DevExpress.XtraReports.UI
Imports tsWPF
Imports tsWPF.Utilidades
Imports System.Data.Entity.Core.Objects

Partial Public Class ProcesosYListados

    Public Shared Sub GeneraExcelProduccionEFCompanias()
        Try

            ' The query runs inside this Using block, and the ToList call below reads all the rows
            ' before the context is disposed.
            Using contexto As bdGestionSeltefen.gestionseltefenEntities = bdGestionSeltefen.gestionseltefenEntities.NuevoContextoCN(False, False, Nothing, True, Nothing)
            Dim fechaInicio As Nullable(Of Date) = Now.AddMonths(-1)
            Dim fechaFin As Nullable(Of Date) = Now

            Dim ventanaFechas As tsWPF.dxwIntervaloFechas
            Dim resultadoDialogo As System.Nullable(Of Boolean)
            Dim salir As Boolean
            ' Each pass opens a new window with the original defaults, because fechaInicio and
            ' fechaFin are not updated inside the loop.
            Do
                ventanaFechas = New tsWPF.dxwIntervaloFechas(fechaInicio, fechaFin, "Introduzca intervalo de Fechas", False, False)
                resultadoDialogo = ventanaFechas.ShowDialog()
                salir = Not resultadoDialogo OrElse (ventanaFechas.FechaInicial IsNot Nothing And ventanaFechas.FechaFinal IsNot Nothing)
            Loop Until salir

            If resultadoDialogo Then
                fechaInicio = ventanaFechas.FechaInicial
                ' One day is added because the query uses a strict less-than. A range ending 31
                ' March queries FechaEfecto < 1 April, which keeps every receipt dated 31 March.
                fechaFin = ventanaFechas.FechaFinal.Value.AddDays(1)

                DevExpress.Xpf.Core.DXSplashScreen.Show(Of SplashScreenJalberen)()
                DevExpress.Xpf.Core.DXSplashScreen.SetState("Generando Listado ...")

                ' The file name takes its year from the start of the range only.
                Dim fichero As String = tsl5.Utilidades.ObtieneFicheroNoExistente(Comun.RutaTemporal & "", "ProduccionCias-" & ventanaFechas.FechaInicial.Value.Year.ToString, "xlsx")

                ' Only receipts whose related enumeration has ValorNumerico1 equal to zero are
                ' counted. Each company's name comes from the first receipt in its group.
                Dim consulta = From x In contexto.recibos Where x.FechaEfecto >= fechaInicio And x.FechaEfecto < fechaFin And x.enumeraciones1.ValorNumerico1 = 0
                                  Group By x.polizassg.idCompania Into grupo = Group
                                  Let compnia = grupo.FirstOrDefault.polizassg.companias.Nombre,
                                      rec = grupo.Count,
                                      total_recibos = grupo.Sum(Function(y) y.TotalRecibo),
                                      Total_comision = grupo.Sum(Function(y) y.TotalComision),
                                      comision_agente = grupo.Sum(Function(y) y.ComisionAgente),
                                      seltefen = grupo.Sum(Function(y) y.SeltefenComisionTotal)
                                  Select compnia, rec, total_recibos, Total_comision, comision_agente, seltefen

                ' The totals are read first; ResumenComisionesCompania, built with arguments, can only be made in memory.
                Dim listaRetorno As List(Of ResumenComisionesCompania(Of String, Integer, Double, Double, Double, Double)) = consulta.AsEnumerable().
                    Select(Function(x) New ResumenComisionesCompania(Of String, Integer, Double, Double, Double, Double)(x.compnia, x.rec, x.total_recibos, x.Total_comision, x.comision_agente, x.seltefen)).
                    OrderBy(Function(x) x.Compañía).ToList

                Dim bytesExcel As Byte() = tsWPF.Utilidades.Varias.IEnumerableAExcel(listaRetorno)
                Using libro As New Workbook
                libro.LoadDocument(bytesExcel, DocumentFormat.Xlsx)
                Dim fila As Integer = 5

                ' Count + 2 puts the totals directly below the last data row if the sheet has one
                ' header row and one row per company. With 3 companies, the sums land in row 5.
                libro.Worksheets(0).Cells("B" & (listaRetorno.Count + 2).ToString).Value = listaRetorno.Sum(Function(x) x.Numero_Recibos)
                libro.Worksheets(0).Cells("C" & (listaRetorno.Count + 2).ToString).Value = listaRetorno.Sum(Function(x) x.Total_Recibos)
                libro.Worksheets(0).Cells("D" & (listaRetorno.Count + 2).ToString).Value = listaRetorno.Sum(Function(x) x.Total_Comision)
                libro.Worksheets(0).Cells("E" & (listaRetorno.Count + 2).ToString).Value = listaRetorno.Sum(Function(x) x.Comision_Agente)
                libro.Worksheets(0).Cells("F" & (listaRetorno.Count + 2).ToString).Value = listaRetorno.Sum(Function(x) x.Seltefen_Comision_Total)

                ' The workbook is saved inside the Using block, while it is still open.
                IO.File.WriteAllBytes(fichero, libro.SaveDocument(DocumentFormat.Xlsx))
                End Using
                Process.Start(fichero)
                DevExpress.Xpf.Core.DXSplashScreen.Close()
            End If
            End Using
        Catch ex As Exception
            ' An error before the dialog is accepted happens before any splash is shown, so the
            ' close is guarded.
            If DevExpress.Xpf.Core.DXSplashScreen.IsActive Then
                DevExpress.Xpf.Core.DXSplashScreen.Close()
            End If
            FuncionesDinamicas.ErrorNoControladoAp("GeneraExcelProduccionEFCompanias", ex)
            DevExpress.Xpf.Core.DXMessageBox.Show(ex.Message, "Error")
        End Try
    End Sub

End Class
