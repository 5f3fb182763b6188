Imports bdGestionSeltefen
Imports DevExpress.Spreadsheet

' Lost portfolio: policies cancelled in a period, with the last receipt each one had. Bookkeeping
' cancellations are not lost portfolio: a supplement closed by a later one (CABA.SUPL), a replaced
' (CABA.SUST), duplicated (CABA.DUP) or wrong (CABA.ER) policy, and rejected supplements.
Public Class CarteraPerdida

    Public Shared Function GeneraExcelCarteraPerdida(FechaInicio As Date?) As Byte()
        Return GeneraExcelCarteraPerdidaEF(FechaInicio, Today)
    End Function

    ' Returns the xlsx bytes, or Nothing when no policy was cancelled between the two dates (both
    ' included).
    Public Shared Function GeneraExcelCarteraPerdidaEF(FechaInicio As Date?, FechaFin As Date?) As Byte()
        Using bd = gestionseltefenEntities.NuevoContextoCN(False, False, Nothing, True, Nothing)
        Dim fi As Date = FechaInicio.Value.Date
        Dim ff As Date = FechaFin.Value.Date.AddDays(1)
        Dim codigos = {"CABA.SUPL", "CABA.SUST", "CABA.DUP", "CABA.ER"}
        Dim idsNoPerdida = bd.enumeraciones.Where(Function(x) codigos.Contains(x.Codigo)).Select(Function(x) x.idEnumeracion).ToList

        ' One row per policy (insurer and number): its last cancelled supplement.
        Dim pols = bd.vf_polizasextendidas.Where(Function(x) x.FechaBaja >= fi AndAlso x.FechaBaja < ff AndAlso (x.idCausaBaja Is Nothing OrElse Not idsNoPerdida.Contains(x.idCausaBaja.Value)) AndAlso Not x.RechazoSuplemento).ToList.
            GroupBy(Function(x) New With {Key x.idCompania, Key x.NumeroPoliza}).Select(Function(g) g.OrderByDescending(Function(x) x.NumeroSuplemento).First).
            OrderBy(Function(x) x.Compania).ThenBy(Function(x) x.NumeroPoliza).ToList
        If pols.Count = 0 Then Return Nothing

        ' The latest receipt of the same policy number and insurer, of any supplement.
        Dim numeros = pols.Select(Function(x) x.NumeroPoliza).Distinct.ToList
        Dim recs = bd.vf_recibosextendidos.Where(Function(x) numeros.Contains(x.NumeroPoliza)).ToList
        Dim filas = pols.Select(Function(p) New With {.p = p, .r = recs.Where(Function(x) x.NumeroPoliza = p.NumeroPoliza AndAlso x.idCompania = p.idCompania).OrderByDescending(Function(x) x.FechaEfecto).FirstOrDefault}).ToList

        Using wb As New Workbook
        Dim ws = wb.Worksheets(0)
        Dim cabecera = {"Compañía", "Número póliza", "Suplemento", "Ramo", "Agente", "Subagente", "Tomador", "CIF tomador", "Matrícula", "Bienes asegurados",
                        "Fecha efecto", "Fecha baja", "Causa baja", "Último recibo", "Efecto último recibo", "Total último recibo", "Comisión último recibo"}
        For i = 0 To cabecera.Length - 1
            ws.Cells(ChrW(AscW("A"c) + i) & "1").Value = cabecera(i)
        Next

        Dim f = 1
        For Each fila In filas
            Dim p = fila.p, r = fila.r
            f += 1
            Dim fs = f.ToString
            ws.Cells("A" & fs).Value = If(p.Compania, "")
            ws.Cells("B" & fs).Value = If(p.NumeroPoliza, "")
            ws.Cells("C" & fs).Value = CDbl(p.NumeroSuplemento)
            ws.Cells("D" & fs).Value = If(p.Ramo, "")
            ws.Cells("E" & fs).Value = If(p.Agente, "")
            ws.Cells("F" & fs).Value = If(p.SubAgente, "")
            ws.Cells("G" & fs).Value = If(p.Tomador, "")
            ws.Cells("H" & fs).Value = If(p.CIFTomador, "")
            ws.Cells("I" & fs).Value = If(p.Matricula, "")
            ws.Cells("J" & fs).Value = If(p.BienesAsegurados, "")
            ws.Cells("K" & fs).Value = p.FechaEfecto
            ws.Cells("L" & fs).Value = CDate(p.FechaBaja)
            ws.Cells("M" & fs).Value = If(p.CausaBaja, "")
            If r IsNot Nothing Then
                ws.Cells("N" & fs).Value = If(r.CodigoRecibo, "")
                ws.Cells("O" & fs).Value = r.FechaEfecto
                If r.TotalRecibo IsNot Nothing Then ws.Cells("P" & fs).Value = CDbl(r.TotalRecibo)
                If r.TotalComision IsNot Nothing Then ws.Cells("Q" & fs).Value = CDbl(r.TotalComision)
            End If
        Next

        ws.Columns("K").NumberFormat = "dd/MM/yyyy"
        ws.Columns("L").NumberFormat = "dd/MM/yyyy"
        ws.Columns("O").NumberFormat = "dd/MM/yyyy"
        ws.Columns("P").NumberFormat = "#,##0.00 ""€"""
        ws.Columns("Q").NumberFormat = "#,##0.00 ""€"""
        ' Totals of the lost premiums and commissions go in the row after the last policy.
        Dim ft = (f + 1).ToString
        ws.Cells("O" & ft).Value = "Total"
        ws.Cells("P" & ft).Value = filas.Where(Function(x) x.r IsNot Nothing AndAlso x.r.TotalRecibo IsNot Nothing).Sum(Function(x) CDbl(x.r.TotalRecibo))
        ws.Cells("Q" & ft).Value = filas.Where(Function(x) x.r IsNot Nothing AndAlso x.r.TotalComision IsNot Nothing).Sum(Function(x) CDbl(x.r.TotalComision))

        Return wb.SaveDocument(DevExpress.Spreadsheet.DocumentFormat.Xlsx)
        End Using
        End Using
    End Function

End Class
