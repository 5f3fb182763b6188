' Builds an Excel workbook of agent receipts and policies for a date range the user picks,
' starting from a template stored in the database under code "CMI". A dialog repeats until it is
' cancelled or returns both dates. The method then loads the template and fills its second and
' third sheets from two database views, beginning at row 2. It saves the workbook to a new file in
' the temporary folder and opens it. A splash screen covers the work, and every failure path
' closes it and reports the error.
Imports System.Linq.Dynamic
Imports DevExpress.Utils.VisualEffects
Imports DevExpress.Xpf.Spreadsheet
Imports DevExpress.XtraExport
Imports System.Data.Objects
Imports tsWPF

Partial Public Class ProcesosYListados
    Public Shared Sub GeneraExcelCMI()
        Try
            ' One context serves the template lookup and both queries, and it is disposed when the
            ' method leaves the Using block.
            Using db As bdGestionSeltefen.gestionseltefenEntities = bdGestionSeltefen.gestionseltefenEntities.NuevoContextoCN(False, False, Nothing, True, Nothing)
            Dim fechaDesde As DateTime?
            Dim fechaHasta As DateTime?
            ' Defaults of one month ago up to now are the initial values shown in the dialog.
            fechaDesde = Now.AddMonths(-1)
            fechaHasta = Now
            Dim intervalo As dxwIntervaloFechas = Nothing, resIntervalo As Boolean? = Nothing
            ' The dialog is shown again while it is accepted with either date empty, and a cancel
            ' (False or Nothing) ends the loop at once.
            Do
                intervalo = New dxwIntervaloFechas(fechaDesde, fechaHasta, "Introduzca intervalo de Fechas", False, False)
                resIntervalo = intervalo.ShowDialog
            Loop Until Not resIntervalo.GetValueOrDefault() OrElse intervalo.FechaInicial.HasValue And intervalo.FechaFinal.HasValue
            ' resIntervalo is a nullable Boolean, so a Nothing result counts as False and nothing
            ' is generated.
            If resIntervalo Then
                fechaDesde = intervalo.FechaInicial
                ' One day is added so the exclusive "<" bounds in both queries include the whole
                ' last chosen day; a chosen end of the 10th at midnight becomes the 11th at
                ' midnight, so rows stamped at 18:00 on the 10th still qualify.
                fechaHasta = intervalo.FechaFinal.Value.AddDays(1)
                ' The splash is only shown once dates are confirmed, and it is closed below or in
                ' the Catch.
                DevExpress.Xpf.Core.DXSplashScreen.Show(Of SplashScreenJalberen)()
                DevExpress.Xpf.Core.DXSplashScreen.SetState("Generando Listado ...")
                Using ss As New DevExpress.Spreadsheet.Workbook
                ' First throws when no template has code "CMI", and the Catch block handles it.
                Dim ByteFichero = (From x In db.plantillas Where x.Codigo = "CMI").First.ficheros.Fichero
                ss.LoadDocument(ByteFichero, DevExpress.Spreadsheet.DocumentFormat.Xlsx)
                ' The requested name is "CMI-" followed by the year of the start date.
                Dim xlFich = tsl5.Utilidades.ObtieneFicheroNoExistente(Comun.RutaTemporal, "CMI-" + intervalo.FechaInicial.Value.Year.ToString(), "xlsx")
                ' Hoja recibos
                Dim lr = (From x In db.vf_recibosextendidos Where x.FechaLiquidacionAgente >= fechaDesde And x.FechaLiquidacionAgente < fechaHasta And Not x.FechaBaja.HasValue).OrderBy(Function(x) x.FechaLiquidacionAgente).ToList
                ' This reload puts the workbook back to the plain template before any cell is
                ' written.
                ss.LoadDocument(ByteFichero, DevExpress.Spreadsheet.DocumentFormat.Xlsx)
                ' Row 1 of each sheet is never written, so data starts at row 2.
                Dim numFila As Integer = 2
                For Each r In lr
                    ' Worksheets is indexed from zero, so index 1 is the workbook's second sheet
                    ' and index 2 the third.
                    ss.Worksheets(1).Cells("A" + numFila.ToString).Value = r.NumeroRecibo
                    ss.Worksheets(1).Cells("B" + numFila.ToString).Value = r.NumeroPoliza
                    ss.Worksheets(1).Cells("C" + numFila.ToString).Value = r.Ramo
                    ss.Worksheets(1).Cells("D" + numFila.ToString).Value = r.Compania
                    ss.Worksheets(1).Cells("E" + numFila.ToString).Value = r.Agente
                    ss.Worksheets(1).Cells("F" + numFila.ToString).Value = r.SubAgente
                    If Not r.FechaBaja Is Nothing Then
                        ss.Worksheets(1).Cells("G" + numFila.ToString).Value = r.FechaBaja.Value
                        ss.Worksheets(1).Cells("H" + numFila.ToString).Value = r.CausaBaja
                    End If
                    ' Value is read on each nullable amount, so a receipt missing any of these
                    ' amounts raises an exception and ends the whole export.
                    ss.Worksheets(1).Cells("I" + numFila.ToString).Value = Double.Parse(r.TotalRecibo.Value)
                    ss.Worksheets(1).Cells("J" + numFila.ToString).Value = Double.Parse(r.PorcentajeComisionAgente.Value)
                    ss.Worksheets(1).Cells("K" + numFila.ToString).Value = Double.Parse(r.ComisionAgente.Value)
                    ' Column L holds the liquidation date, which is also the filter and sort key.
                    ss.Worksheets(1).Cells("L" + numFila.ToString).Value = r.FechaLiquidacionAgente.Value
                    numFila += 1
                Next
                ' Hoja Polizas
                numFila = 2
                ' The policy filter uses the same exclusive bound. ToList runs first, so the
                ' sorting happens in memory.
                Dim lp = (From x In db.vf_polagrextendidas Where (x.fechaPoliza >= fechaDesde And x.fechaPoliza < fechaHasta) AndAlso x.totalComisiones <> 0 AndAlso x.CodigoAgente <> "1" And x.CodigoAgente <> "2").ToList.OrderBy(Function(x) x.fechaPoliza)
                ' numFila was reset to 2, so the policy sheet fills from row 2 like the receipt
                ' sheet.
                For Each p In lp
                    ss.Worksheets(2).Cells("A" + numFila.ToString).Value = p.poliza
                    ss.Worksheets(2).Cells("B" + numFila.ToString).Value = p.fechaPoliza.Value
                    ss.Worksheets(2).Cells("C" + numFila.ToString).Value = p.CIFAsegurado
                    ss.Worksheets(2).Cells("D" + numFila.ToString).Value = p.fechaPropuesta.Value
                    ss.Worksheets(2).Cells("E" + numFila.ToString).Value = p.PlanLineaDescripcion
                    ss.Worksheets(2).Cells("F" + numFila.ToString).Value = p.Grupo
                    ss.Worksheets(2).Cells("G" + numFila.ToString).Value = p.Colectivo
                    ss.Worksheets(2).Cells("H" + numFila.ToString).Value = p.Agente
                    ss.Worksheets(2).Cells("I" + numFila.ToString).Value = p.Compania
                    ss.Worksheets(2).Cells("J" + numFila.ToString).Value = p.CIFTomador
                    ' The accounting year and quarter are written as whole numbers, and the
                    ' remaining amounts are written as doubles.
                    ss.Worksheets(2).Cells("K" + numFila.ToString).Value = Integer.Parse(p.anoContable.Value)
                    ss.Worksheets(2).Cells("L" + numFila.ToString).Value = Integer.Parse(p.trimestreContable.Value)
                    ss.Worksheets(2).Cells("M" + numFila.ToString).Value = p.referenciaHP
                    ss.Worksheets(2).Cells("N" + numFila.ToString).Value = p.directorio
                    ' As with receipts, a null in any amount column stops the export through the
                    ' Catch.
                    ss.Worksheets(2).Cells("O" + numFila.ToString).Value = Double.Parse(p.porcentajeAplicado.Value)
                    ss.Worksheets(2).Cells("P" + numFila.ToString).Value = Double.Parse(p.primaComercial.Value)
                    ss.Worksheets(2).Cells("Q" + numFila.ToString).Value = Double.Parse(p.bonificacionRecargo.Value)
                    ss.Worksheets(2).Cells("R" + numFila.ToString).Value = Double.Parse(p.primaComercialNeta.Value)
                    ss.Worksheets(2).Cells("S" + numFila.ToString).Value = Double.Parse(p.recargoFLCCS.Value)
                    ss.Worksheets(2).Cells("T" + numFila.ToString).Value = Double.Parse(p.recargoPrima.Value)
                    ss.Worksheets(2).Cells("U" + numFila.ToString).Value = Double.Parse(p.subvencionENESA.Value)
                    ss.Worksheets(2).Cells("V" + numFila.ToString).Value = Double.Parse(p.subvencionCCAA.Value)
                    ss.Worksheets(2).Cells("W" + numFila.ToString).Value = Double.Parse(p.aCargoTomador.Value)
                    ss.Worksheets(2).Cells("X" + numFila.ToString).Value = Double.Parse(p.diferencia.Value)
                    ss.Worksheets(2).Cells("Y" + numFila.ToString).Value = Double.Parse(p.comisionesIncentivoAgente.Value)
                    ss.Worksheets(2).Cells("Z" + numFila.ToString).Value = Double.Parse(p.comisionesComisionAgente.Value)
                    numFila += 1
                Next
                ' Guarda el libro.
                IO.File.WriteAllBytes(xlFich, ss.SaveDocument(DevExpress.Spreadsheet.DocumentFormat.Xlsx))
                ' Muestra la hoja de exportación.
                Process.Start(xlFich)
                End Using
                ' On the success path the splash is closed only after the file has been saved and
                ' launched.
                DevExpress.Xpf.Core.DXSplashScreen.Close()
            End If
            End Using
        Catch ex As Exception
            ' The check is needed because the failure may come before the splash was shown, for
            ' example while creating the context or showing the dialog.
            If DevExpress.Xpf.Core.DXSplashScreen.IsActive Then
                DevExpress.Xpf.Core.DXSplashScreen.Close()
            End If
            ' The exception is logged under a fixed label and then shown to the user in a message
            ' box.
            FuncionesDinamicas.ErrorNoControladoAp("GeneraExcelProduccionEFCompanias", ex)
            DevExpress.Xpf.Core.DXMessageBox.Show(ex.Message, "Error")
        End Try
    End Sub

End Class
