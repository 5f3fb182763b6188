' Builds a spreadsheet of agent commissions per quarter for a date range the user picks. Settled
' receipts are loaded and grouped by agent and month in memory. Payment regularizations are
' grouped on the query side and then merged into those monthly rows. The monthly rows are rolled
' up into quarters, written to an xlsx file in the temporary folder, and opened. A splash screen
' covers the work, and any exception closes it, is logged and is shown to the user.
Imports DevExpress.Data.Filtering
Imports DevExpress.Office.Utils
Imports DevExpress.Utils
Imports DevExpress.Xpf.Core
Imports DevExpress.Xpf.Grid
Imports DevExpress.Xpf.LayoutControl
Imports DevExpress.Xpf.Printing
Imports DevExpress.Xpf.Spreadsheet
Imports tsWPF
Imports TSpdfUtils
Imports System.Data.Objects
Imports System.Data.Entity
Imports bdGestionSeltefen
Imports System.Windows
Imports DevExpress.XtraReports.UI
Imports DevExpress.Xpf.DocumentViewer
Imports DevExpress.Xpf.Editors
Imports DevExpress.Spreadsheet
Imports DevExpress.Utils.Filtering
Imports System.Linq.Expressions
Imports DevExpress.Xpf.Core.HitTest
Imports System.Net.Mail
Imports DevExpress.XtraExport
Imports DevExpress.XtraPrinting
Imports System.Data.OleDb
Imports DevExpress.Mvvm.Native
Imports System.Security.Policy

Partial Public Class ProcesosYListados

#Region "Liquidacion Agentes"


    Public Shared Sub GeneraExcelLiquidadoAgentesEF()
        Try


            ' The Using block disposes the context on every exit, including the early Exit Sub
            ' when the dialog is cancelled.
            Using BD As gestionseltefenEntities = gestionseltefenEntities.NuevoContextoCN(False, False, Nothing, True, Nothing)
            ' The dialog starts with the whole previous calendar year as its default range.
            Dim Inicio As Date? = New Date(Now.Year - 1, 1, 1)
            Dim Fin As Date? = New Date(Now.Year - 1, 12, 31)
            Dim dx As dxwIntervaloFechas

            Dim bValor As Boolean?
            ' The dialog is shown again until both dates are filled in, and cancelling leaves the
            ' method without doing anything.
            Do
                dx = New dxwIntervaloFechas(Inicio, Fin, "Introduzca intervalo de Fechas", False, False)
                bValor = dx.ShowDialog
                If Not bValor.GetValueOrDefault Then
                    Exit Sub
                Else
                    If dx.FechaInicial Is Nothing = False And dx.FechaFinal Is Nothing = False Then Exit Do
                End If
            Loop

            ' The loop only ends with a confirmed dialog, so this is true whenever it is reached.
            If bValor Then

                Inicio = dx.FechaInicial
                Fin = dx.FechaFinal

                DXSplashScreen.Show(Of SplashScreenJalberen)(WindowStartupLocation.CenterScreen)
                DXSplashScreen.SetState("Generando Listado ...")

                ' The base name carries the start year, so a range starting 1 Jan 2023 uses
                ' "LiquidacionesAgentes-2023".
                Dim NombreExcel = tsl5.Utilidades.ObtieneFicheroNoExistente(RutaTemporal, "LiquidacionesAgentes-" & dx.FechaInicial.Value.Year.ToString, "xlsx")

                ' If no enumeration has this code, First throws, and the Catch block reports the
                ' error.
                Dim idTipoLiquidacion = BD.enumeraciones.First(Function(x) x.Codigo = "TIPLIQAG.LIQUIDACION").idEnumeracion

                ' MySQL's provider cannot run this grouping with its FirstOrDefault navigations (unknown column), so
                ' the rows come with their receipt, agent and settlement and are grouped in memory.
                Dim LiquidacionesPeriodo = From x In BD.liquidacionesagenterecibos.Include("recibos.agentes").Include("liquidacionesagentes") Where x.liquidacionesagentes.Fecha >= Inicio And x.liquidacionesagentes.Fecha <= Fin And x.liquidacionesagentes.idTipoLiquidacion = idTipoLiquidacion

                ' Each group is one agent and month. Its CIF and name come from the group's first
                ' row, and ComisionAgente is summed and converted to Double so regularizations can
                ' be added to it.
                Dim Liquidadas = LiquidacionesPeriodo.AsEnumerable.GroupBy(Function(x) New With {Key x.recibos.idAgente, Key .Mes = x.liquidacionesagentes.Fecha.Month}).Select(Function(m) New ResumenLiquidadoAgente With {.CIF = m.FirstOrDefault.recibos.agentes.CIF, .Agente = m.FirstOrDefault.recibos.agentes.Nombre, .Mes = m.FirstOrDefault.liquidacionesagentes.Fecha.Month, .TotalComision = CDbl(m.Sum(Function(y) y.recibos.ComisionAgente))}).OrderBy(Function(X) X.Agente).ToList

                ' Regularizations are filtered by their settlement date only, with no
                ' settlement-type condition.
                Dim RegularizacionesPeriodo = From x In BD.regularizacionespagosagentes Where x.liquidacionesagentes.Fecha >= Inicio And x.liquidacionesagentes.Fecha <= Fin

                Dim Regularizadas = RegularizacionesPeriodo.GroupBy(Function(x) New With {Key x.recibos.idAgente, Key .Mes = x.liquidacionesagentes.Fecha.Month}).Select(Function(m) New With {.CIF = m.FirstOrDefault.recibos.agentes.CIF, .Agente = m.FirstOrDefault.recibos.agentes.Nombre, .Mes = m.FirstOrDefault.liquidacionesagentes.Fecha.Month, .TotalComision = m.Sum(Function(y) y.recibos.ComisionAgente)}).OrderBy(Function(X) X.Agente).ToList


                For Each Regularizada In Regularizadas
                    ' Matching uses agent name and month. For example, a regularization of 50 in
                    ' March adds to an existing March total of 200, giving 250, and with no match
                    ' it becomes a new row of 50.
                    Dim Liquidada = Liquidadas.FirstOrDefault(Function(x) x.Agente = Regularizada.Agente And x.Mes = Regularizada.Mes)
                    If Liquidada Is Nothing Then
                        Liquidada = New ResumenLiquidadoAgente

                        Liquidadas.Add(Liquidada)
                        Liquidada.CIF = Regularizada.CIF
                        Liquidada.Mes = Regularizada.Mes
                        Liquidada.TotalComision = Regularizada.TotalComision
                        Liquidada.Agente = Regularizada.Agente
                    Else
                        Liquidada.TotalComision += Regularizada.TotalComision
                    End If
                Next

                ' Quarter is (Mes - 1) \ 3 + 1, so month 5 gives 4 \ 3 + 1 = 2 and month 12 gives
                ' 11 \ 3 + 1 = 4. Rows are sorted by agent and then quarter.
                Dim ResumenAgentes = Liquidadas.GroupBy(Function(x) New With {Key x.Agente, Key .Trimestre = (x.Mes - 1) \ 3 + 1}).Select(Function(g) New With {.CIF = g.First.CIF, .Agente = g.First.Agente, .Trimestre = (g.First.Mes - 1) \ 3 + 1, .TotalComision = g.Sum(Function(y) y.TotalComision)}).OrderBy(Function(x) x.Agente).ThenBy(Function(x) x.Trimestre).ToList

                tsWPF.Utilidades.Varias.IEnumerableAExcel(ResumenAgentes, NombreExcel)
                ' The new file is opened with whatever application the system associates with
                ' xlsx.
                Process.Start(NombreExcel)

                DXSplashScreen.Close()

            End If
            End Using

        Catch ex As Exception
            ' The splash may not have been shown yet if the failure happened during the dialog or
            ' the query, so it is only closed when active.
            If DXSplashScreen.IsActive Then DXSplashScreen.Close()
            ErrorNoControladoAp(NameOf(GeneraExcelLiquidadoAgentesEF), ex)
            DXMessageBox.Show(ex.Message, "Error")
        End Try
    End Sub

#End Region

End Class
