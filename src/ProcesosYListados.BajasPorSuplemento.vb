' Two shared routines export Excel lists of cancellations whose cause is the "CABA.SUPL"
' enumeration. Each opens a data context, resolves that enumeration's id, selects the matching
' records, maps them to list rows and writes them with Varias.IEnumerableAExcel to a new temporary
' file, then opens it. A splash screen covers the work and is closed before the file opens, before
' the no-data message, or in the error handler. The first routine is filtered by an effect-date
' range the user enters; the second scans every extended policy row.
Imports bdGestionSeltefen
Imports bdGestionSeltefen.Utilidades
Imports DevExpress.Docs
Imports DevExpress.Spreadsheet
Imports DevExpress.Xpf
Imports DevExpress.Xpf.Core
Imports ProcesosEIAC_V5.CtrEIAC
Imports System.IO
Imports System.Windows
Imports tsl5
Imports tsWPF.Utilidades
Imports tsWPF


Partial Public Class ProcesosYListados

    Public Shared Sub GeneraExcelRecibosUltimaBajaSupl()
        Try
            Using gc = gestionseltefenEntities.NuevoContextoCN(False, False, Nothing, True, Nothing)
            Dim fechaInicio As Date? = Now.AddMonths(-1)
            Dim fechaFin As Date? = Now
            Dim dxwdlgFechas As dxwIntervaloFechas
            Dim DialogResultTmp As Boolean?

            ' The dialog is shown again while the user accepts it with either date empty;
            ' cancelling leaves the loop and the routine does nothing.
            Do
                dxwdlgFechas = New dxwIntervaloFechas(fechaInicio, fechaFin, "Introduzca Intervalo Fechas de Efecto", False, False)
                DialogResultTmp = dxwdlgFechas.ShowDialog
            Loop While DialogResultTmp = True AndAlso Not (dxwdlgFechas.FechaInicial.HasValue And dxwdlgFechas.FechaFinal.HasValue)

            If DialogResultTmp = True Then
                fechaInicio = dxwdlgFechas.FechaInicial
                ' Adding one day and comparing with "<" includes the whole final day: a range of 1
                ' to 31 March selects effect dates before 1 April.
                fechaFin = dxwdlgFechas.FechaFinal.Value.AddDays(1)
                Call DXSplashScreen.Show(Of SplashScreenJalberen)(startuplocation:=WindowStartupLocation.CenterScreen)
                Call DXSplashScreen.SetState("Generando Listado ...")

                ' First throws if no enumeration has this code, and the outer handler then reports
                ' the exception message.
                Dim ePendRecibo = gc.enumeraciones.First(Function(x) x.Codigo = "CABA.SUPL").idEnumeracion

                Dim rutaFicheroTmp = tsl5.Utilidades.ObtieneFicheroNoExistente(RutaTemporal, $"RecibosUltRecBajSUPL-{dxwdlgFechas.FechaInicial.Value.Year.ToString()}", "xlsx")
                ' Include loads each receipt's polizassg with it, so the loop below can read its
                ' policy number and company.
                Dim Recibos = gc.recibos.Include("polizassg") _
                              .Where(Function(x) x.FechaEfecto >= fechaInicio And x.FechaEfecto < fechaFin And x.idCausaBaja.HasValue AndAlso x.idCausaBaja = ePendRecibo).ToList

                Dim ListaFinal As New List(Of recibos)
                For Each r In Recibos
                    ' This runs one query per candidate. The list of same-policy, same-company
                    ' receipts always contains r, so First has a row to return.
                    Dim idUltimoRec = gc.recibos.Where(Function(x) x.polizassg.NumeroPoliza = r.polizassg.NumeroPoliza AndAlso x.polizassg.idCompania = r.polizassg.idCompania) _
                                    .OrderByDescending(Function(x) x.polizassg.NumeroSuplemento _
                                    ).ThenByDescending(Function(x) x.FechaVencimiento _
                                    ).ThenByDescending(Function(x) x.idRecibo _
                                    ).Select(Function(x) x.idRecibo).First

                    ' A cancelled receipt is kept only if it is the policy's latest. Example: the
                    ' policy has receipts in supplements 0 and 1, and the cancelled one is in
                    ' supplement 0. It is dropped, because the supplement 1 receipt ranks first.
                    If idUltimoRec = r.idRecibo Then ListaFinal.Add(r)

                Next

                If ListaFinal.Count > 0 Then
                    Dim lstLBajas = ListaFinal.Select(Function(x) x.AListadoBajas).ToList
                    Dim datosFicheroDocumento = Varias.IEnumerableAExcel(Of ListadoBajas)(lstLBajas)
                    IO.File.WriteAllBytes(rutaFicheroTmp, datosFicheroDocumento)

                    ' The splash is closed first, and Process.Start then opens the workbook with
                    ' the application registered for .xlsx.
                    Call DXSplashScreen.Close()

                    Call Process.Start(rutaFicheroTmp)
                Else
                    Call DXSplashScreen.Close()
                    DXMessageBox.Show("No hay Datos que mostrar", "Atención")
                End If

            End If
            End Using
        Catch ex As Exception
            ' An exception can come before or after the splash was shown, so it is closed only if
            ' active.
            If DXSplashScreen.IsActive Then DXSplashScreen.Close()

            ErrorNoControladoAp("GeneraExcelProduccionEFSeltefen", ex)
            DXMessageBox.Show(ex.Message, "Error")
        End Try
    End Sub

    ''' <summary>
    ''' Exports one row per CiaNumeroPoliza whose highest supplement number was cancelled by
    ''' supplement (CABA.SUPL), taken from that supplement.
    ''' </summary>
    Public Shared Sub GeneraExcelPolizasBajaSupl()
        Try
            Using gc = gestionseltefenEntities.NuevoContextoCN(False, False, Nothing, True, Nothing)
            Call DXSplashScreen.Show(Of SplashScreenJalberen)(startuplocation:=WindowStartupLocation.CenterScreen)
            Call DXSplashScreen.SetState("Generando Listado ...")

            Dim ePendRecibo = gc.enumeraciones.First(Function(x) x.Codigo = "CABA.SUPL").idEnumeracion

            Dim rutaFicheroTmp = tsl5.Utilidades.ObtieneFicheroNoExistente(RutaTemporal, "PolizasUltRecBajSUPL", "xlsx")
            ' ToList loads the whole view into memory before grouping, so the grouping and the
            ' Where lambda run in memory.
            Dim lBajas = gc.vf_polizasextendidas.ToList.GroupBy(Function(x) x.CiaNumeroPoliza).Where(Function(x)
                             ' The group's highest supplement is taken first: EF cannot put the group itself into its query.
                             Dim maxSupl = x.Max(Function(z) z.NumeroSuplemento)
                             ' If several rows share the top supplement number, the first one in
                             ' load order decides. The row exported below may be a different one
                             ' of them.
                             Return x.First(Function(y) y.NumeroSuplemento = maxSupl).idCausaBaja.GetValueOrDefault = ePendRecibo
                         End Function).Select(Function(x) x.OrderByDescending(Function(y) y.NumeroSuplemento).First).ToList

            If lBajas.Count > 0 Then
                ' Each surviving policy becomes one reduced-list row.
                Dim lstLBajas = lBajas.Select(Function(x) x.AListadoReducido).ToList
                Dim datosFicheroDocumento = Varias.IEnumerableAExcel(Of ListadoReducido)(lstLBajas)
                IO.File.WriteAllBytes(rutaFicheroTmp, datosFicheroDocumento)

                Call DXSplashScreen.Close()

                Call Process.Start(rutaFicheroTmp)
            Else
                Call DXSplashScreen.Close()
                DXMessageBox.Show("No hay Datos que mostrar", "Atención")
            End If
            End Using

        Catch ex As Exception
            If DXSplashScreen.IsActive Then DXSplashScreen.Close()

            ErrorNoControladoAp("GeneraExcelProduccionEFSeltefen", ex)
            DXMessageBox.Show(ex.Message, "Error")
        End Try
    End Sub


End Class
