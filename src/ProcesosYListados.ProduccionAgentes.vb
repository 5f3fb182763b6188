' Builds an Excel summary of production per agent for a date range, an optional company and a
' chosen set of ramos picked in a dialog. The dialog is shown again until the user cancels or
' gives both dates. Matching rows of vf_recibos_estadisticas are grouped by agent and totalled
' three ways: EMISIÓN rows, CARTERA rows and all rows. A shared helper turns the list into xlsx
' bytes, which are reloaded into a DevExpress workbook to add a title row and a totals row, then
' saved to a new temporary file and opened. A splash screen covers the work and is closed on both
' the success and the error path.
Imports System.Data.Objects.SqlClient
Imports bd = bdGestionSeltefen
Imports System.Windows
Imports DevExpress.Xpf.Core
Imports DevExpress.Xpf.Editors
Imports DevExpress.Xpf.Editors.Settings
Imports DevExpress.Xpf.Grid
Imports DevExpress.Xpf.Printing
Imports DevExpress.Spreadsheet
Imports DevExpress.XtraEditors
Imports DevExpress.XtraGrid
Imports GestionSeltefen.Comun
Imports tsl5.Utilidades
Imports tsWPF.Utilidades
Imports System.Linq.Dynamic


Partial Public Class ProcesosYListados

    Public Shared Sub GeneraExcelProduccionEFAgentes()
        Try
            ' The context stays open until the workbook has been written, because the query and
            ' the grouping below both use it.
            Using db = bdGestionSeltefen.gestionseltefenEntities.NuevoContextoCN(False, False, Nothing, True, Nothing)
            Dim InicioMes As Date?, FinMes As Date?
            ' Default range is one month back to now; these values only seed the dialog and are
            ' replaced by the user's choice.
            InicioMes = (Now).AddMonths(-1)
            FinMes = Now
            Dim lCias = db.companias.Where(Function(x) x.FechaBaja Is Nothing).OrderBy(Function(x) x.Nombre).ToList
            Dim LRamos = db.ramos.OrderBy(Function(x) x.Descripcion).ToList
            Dim selec As Boolean?
            Dim ventana As dxwIntervaloFechasCiaRamos
            ' A new dialog is created each pass; the loop ends when the result is Nothing or False
            ' (cancel) or when both dates are filled, so accepting with a missing date reopens it.
            Do
                ventana = New dxwIntervaloFechasCiaRamos(lCias, LRamos, InicioMes, FinMes, "Introduzca intervalo de fechas y compañía (En blanco todas)", False)
                selec = ventana.ShowDialog
            Loop Until (Not selec.HasValue OrElse Not selec.Value) OrElse (ventana.FechaInicial.HasValue And ventana.FechaFinal.HasValue)
            If selec.HasValue AndAlso selec.Value Then
                ' The company name is used only in the title; First throws if the id is not in
                ' lCias, and the outer Catch then handles it.
                Dim CiaSeleccionada = If(ventana.idCia.HasValue, lCias.First(Function(x) x.id = ventana.idCia.Value).Nombre, "Todas")
                InicioMes = ventana.FechaInicial
                ' FinMes becomes an exclusive upper bound: a final date of 31/03 gives 01/04, and
                ' the query keeps FechaEfecto < FinMes, so the whole last day is included.
                FinMes = ventana.FechaFinal.Value.AddDays(1)
                Dim idCia = ventana.idCia
                ' If no ramo is selected, the Contains filter matches no rows and the sheet has no
                ' data rows.
                Dim LRamosSeleccionados = ventana.RamosSeleccionados.Select(Function(x) x.idRamo).ToArray
                DXSplashScreen.Show(Of tsWPF.SplashScreenJalberen)(WindowStartupLocation.CenterScreen, Nothing, SplashScreenClosingMode.Default)
                DXSplashScreen.SetState("Generando Listado ...")
                ' The file name carries only the year of the start date; ObtieneFicheroNoExistente
                ' is given the temporary folder so earlier reports are not overwritten.
                Dim FicheroXls = ObtieneFicheroNoExistente(Comun.RutaTemporal, "ProduccionAgentes-" & ventana.FechaInicial.Value.Year.ToString, "xlsx")


                ' ToList runs the filtered query and brings the agent groups into memory, so every
                ' aggregate below runs in LINQ to Objects rather than in the database.
                Dim ListadoAños = db.vf_recibos_estadisticas.Where(Function(x) x.FechaBaja Is Nothing AndAlso x.FechaEfecto >= InicioMes AndAlso x.FechaEfecto < FinMes AndAlso LRamosSeleccionados.Contains(x.idRamo) AndAlso (Not idCia.HasValue OrElse x.idCompania = idCia.Value)).GroupBy(Function(x) x.idAgente).ToList

                Dim ListadoData = ListadoAños.Select(Function(x)
                                                          ' Each group has at least one row, so FirstOrDefault
                                                          ' here always returns a row.
                                                          Dim Agente = x.FirstOrDefault.Agente
                                                          ' Policies are counted as distinct CiaNumeroPoliza
                                                          ' values: three EMISIÓN receipts on two policy
                                                          ' numbers give 2.
                                                          Dim Numero_Polizas_Emision = x.Where(Function(y) y.TipoProduccion = "EMISIÓN").GroupBy(Function(y) y.CiaNumeroPoliza).Count
                                                          Dim Total_Recibos_Emision = x.Where(Function(y) y.TipoProduccion = "EMISIÓN").Sum(Function(y) y.TotalRecibo.Value)
                                                          Dim Total_Comision_Emision = x.Where(Function(y) y.TipoProduccion = "EMISIÓN").Sum(Function(y) y.TotalComision.Value)
                                                          Dim Comision_Agente_Emision = x.Where(Function(y) y.TipoProduccion = "EMISIÓN").Sum(Function(y) y.ComisionAgente.Value)
                                                          Dim Seltefen_Comision_Total_Emision = x.Where(Function(y) y.TipoProduccion = "EMISIÓN").Sum(Function(y) y.SeltefenComisionTotal.Value)
                                                          Dim Numero_Polizas_Cartera = x.Where(Function(y) y.TipoProduccion = "CARTERA").GroupBy(Function(y) y.CiaNumeroPoliza).Count
                                                          Dim Total_Recibos_Cartera = x.Where(Function(y) y.TipoProduccion = "CARTERA").Sum(Function(y) y.TotalRecibo.Value)
                                                          Dim Total_Comision_Cartera = x.Where(Function(y) y.TipoProduccion = "CARTERA").Sum(Function(y) y.TotalComision.Value)
                                                          Dim Comision_Agente_Cartera = x.Where(Function(y) y.TipoProduccion = "CARTERA").Sum(Function(y) y.ComisionAgente.Value)
                                                          Dim Seltefen_Comision_Total_Cartera = x.Where(Function(y) y.TipoProduccion = "CARTERA").Sum(Function(y) y.SeltefenComisionTotal.Value)
                                                          ' These totals take every row of the agent,
                                                          ' including any TipoProduccion other than EMISIÓN or
                                                          ' CARTERA, so they can exceed the sum of the two
                                                          ' partial columns.
                                                          Dim NumeroPolizas = x.GroupBy(Function(y) y.CiaNumeroPoliza).Count
                                                          Dim Total_Recibos = x.Sum(Function(y) y.TotalRecibo.Value)
                                                          Dim Total_Comision = x.Sum(Function(y) y.TotalComision.Value)
                                                          Dim Comision_Agente = x.Sum(Function(y) y.ComisionAgente.Value)
                                                          Dim Seltefen_Comision_Total = x.Sum(Function(y) y.SeltefenComisionTotal.Value)
                                                          ' The order of these properties sets the column
                                                          ' order: Agente in A, emission figures in B–F,
                                                          ' portfolio figures in G–K and overall figures in
                                                          ' L–P, which the totals row below depends on.
                                                          Return New With {Agente, Numero_Polizas_Emision, Total_Recibos_Emision, Total_Comision_Emision, Comision_Agente_Emision, Seltefen_Comision_Total_Emision, Numero_Polizas_Cartera, Total_Recibos_Cartera, Total_Comision_Cartera, Comision_Agente_Cartera, Seltefen_Comision_Total_Cartera, .Numero_Polizas = NumeroPolizas, Total_Recibos, Total_Comision, Comision_Agente, Seltefen_Comision_Total}
                                                      End Function)
                Dim ListadoDataOrden = ListadoData.OrderBy(Function(x) x.Agente).ToList

                Dim bytes = tsWPF.Utilidades.Varias.IEnumerableAExcel(ListadoDataOrden)
                Using wb As New DevExpress.Spreadsheet.Workbook()
                wb.LoadDocument(bytes, DevExpress.Spreadsheet.DocumentFormat.Xlsx)
                ' Inserting a row pushes the helper's header to row 2 and the data to rows 3
                ' through Count+2; with 5 agents the data fills rows 3–7 and the totals go in row
                ' 8 (Count+3).
                wb.Worksheets(0).Rows.Insert(0)
                wb.Worksheets(0).Range("A1:F1").Merge()
                wb.Worksheets(0).Cells("A1").FillColor = System.Drawing.Color.LightGreen
                ' The title subtracts the extra day again, so it shows the range the user chose.
                wb.Worksheets(0).Cells("A1").Value = "Producción por agentes del " & InicioMes.Value.ToString("dd/MM/yyyy") & " al " & FinMes.Value.AddDays(-1).ToString("dd/MM/yyyy") & " Compañía: " & CiaSeleccionada
                ' Columns B to P of the row just after the data receive the sums of each numeric
                ' property over all agents.
                wb.Worksheets(0).Cells("B" & (ListadoDataOrden.Count + 3).ToString).Value = ListadoDataOrden.Sum(Function(x) x.Numero_Polizas_Emision)
                wb.Worksheets(0).Cells("C" & (ListadoDataOrden.Count + 3).ToString).Value = ListadoDataOrden.Sum(Function(x) x.Total_Recibos_Emision)
                wb.Worksheets(0).Cells("D" & (ListadoDataOrden.Count + 3).ToString).Value = ListadoDataOrden.Sum(Function(x) x.Total_Comision_Emision)
                wb.Worksheets(0).Cells("E" & (ListadoDataOrden.Count + 3).ToString).Value = ListadoDataOrden.Sum(Function(x) x.Comision_Agente_Emision)
                wb.Worksheets(0).Cells("F" & (ListadoDataOrden.Count + 3).ToString).Value = ListadoDataOrden.Sum(Function(x) x.Seltefen_Comision_Total_Emision)
                wb.Worksheets(0).Cells("G" & (ListadoDataOrden.Count + 3).ToString).Value = ListadoDataOrden.Sum(Function(x) x.Numero_Polizas_Cartera)
                wb.Worksheets(0).Cells("H" & (ListadoDataOrden.Count + 3).ToString).Value = ListadoDataOrden.Sum(Function(x) x.Total_Recibos_Cartera)
                wb.Worksheets(0).Cells("I" & (ListadoDataOrden.Count + 3).ToString).Value = ListadoDataOrden.Sum(Function(x) x.Total_Comision_Cartera)
                wb.Worksheets(0).Cells("J" & (ListadoDataOrden.Count + 3).ToString).Value = ListadoDataOrden.Sum(Function(x) x.Comision_Agente_Cartera)
                wb.Worksheets(0).Cells("K" & (ListadoDataOrden.Count + 3).ToString).Value = ListadoDataOrden.Sum(Function(x) x.Seltefen_Comision_Total_Cartera)
                wb.Worksheets(0).Cells("L" & (ListadoDataOrden.Count + 3).ToString).Value = ListadoDataOrden.Sum(Function(x) x.Numero_Polizas)
                wb.Worksheets(0).Cells("M" & (ListadoDataOrden.Count + 3).ToString).Value = ListadoDataOrden.Sum(Function(x) x.Total_Recibos)
                wb.Worksheets(0).Cells("N" & (ListadoDataOrden.Count + 3).ToString).Value = ListadoDataOrden.Sum(Function(x) x.Total_Comision)
                wb.Worksheets(0).Cells("O" & (ListadoDataOrden.Count + 3).ToString).Value = ListadoDataOrden.Sum(Function(x) x.Comision_Agente)
                wb.Worksheets(0).Cells("P" & (ListadoDataOrden.Count + 3).ToString).Value = ListadoDataOrden.Sum(Function(x) x.Seltefen_Comision_Total)
                ' The workbook is saved to bytes and written before the Using disposes it.
                IO.File.WriteAllBytes(FicheroXls, wb.SaveDocument(DevExpress.Spreadsheet.DocumentFormat.Xlsx))
                End Using
                ' The file is opened with whatever application the system associates with .xlsx.
                System.Diagnostics.Process.Start(FicheroXls)
                DXSplashScreen.Close()
            End If 'Cancelar
            End Using
        Catch ex As Exception
            ' The check is needed because the error may occur before the splash screen was shown,
            ' for example in the dialog or in the context creation.
            If DXSplashScreen.IsActive Then DXSplashScreen.Close()
            ' The error is logged first, and only then shown to the user with its message.
            FuncionesDinamicas.ErrorNoControladoAp("GeneraExcelProduccionEFAgentes", ex)
            DXMessageBox.Show(ex.Message, "Error")
        End Try
    End Sub
End Class
