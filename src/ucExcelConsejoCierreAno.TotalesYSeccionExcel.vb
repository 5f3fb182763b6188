' Holds per-company and per-family totals, each in three nullable sets of amount, receipt count
' and policy count, and fills a block of account rows in the workbook's second sheet.
' RellenaSeccionExcel writes one row per account, starting at the row number the caller passes in.
Imports DevExpress.Spreadsheet
Imports DevExpress.Xpf.Core
Imports tsWPF
Partial Public Class ucExcelConsejoCierreAno
    Inherits tsUserControl

    ''' <summary>
    ''' Nullable fields let a total stay empty rather than read as zero.
    ''' </summary>
    Private Class TotalPorCia
        Public Property idCompania As Integer
        Public Property NombreCompañia As String
        Public Property TotalImporte As Double?
        Public Property NumeroRecibos As Integer?
        Public Property NumeroPolizas As Integer?
        Public Property TotalImporteC As Double?
        Public Property NumeroRecibosC As Integer?
        Public Property NumeroPolizasC As Integer?
        Public Property TotalImporteP As Double?
        Public Property NumeroRecibosP As Integer?
        Public Property NumeroPolizasP As Integer?
    End Class

    Private Class TotalPorFamilia
        Public Property idFamilia As Integer
        Public Property Familia As String
        Public Property TotalImporte As Double?
        Public Property NumeroRecibos As Integer?
        Public Property NumeroPolizas As Integer?
        Public Property TotalImporteC As Double?
        Public Property NumeroRecibosC As Integer?
        Public Property NumeroPolizasC As Integer?
        Public Property TotalImporteP As Double?
        Public Property NumeroRecibosP As Integer?
        Public Property NumeroPolizasP As Integer?
    End Class


    ''' <summary>
    ''' i is passed ByVal, so the caller's row counter does not advance. For example, i = 5 with
    ''' three accounts writes rows 5, 6 and 7.
    ''' </summary>
    Private Sub RellenaSeccionExcel(wb As Workbook, cuentas As List(Of bdGestionSeltefen.cuentas), i As Integer, Denominacion As String)

        Try

            For Each c In cuentas
                wb.Worksheets(1).Cells("C" & i.ToString).Value = c.Denominacion
                ' A passed label replaces every account's own name, so all rows show the same
                ' text.
                If Denominacion <> "" Then
                    wb.Worksheets(1).Cells("C" & i.ToString).Value = Denominacion
                End If
                ' Only magnitudes are written, so a balance of -1500 shows as 1,500.
                wb.Worksheets(1).Cells("D" & i.ToString).Value = Math.Abs(c.TotalPresupuestado)
                wb.Worksheets(1).Cells("D" & i.ToString).NumberFormat = "#,##0 " & Chr(34) & Chr(34)
                wb.Worksheets(1).Cells("E" & i.ToString).Value = Math.Abs(c.TotalSaldoAntesCierre)
                wb.Worksheets(1).Cells("E" & i.ToString).NumberFormat = "#,##0 " & Chr(34) & Chr(34)
                wb.Worksheets(1).Rows(i.ToString).Height = 71
                i += 1
            Next

        Catch ex As Exception
            ' Any error stops the loop but keeps the rows already written. The splash screen is
            ' closed first so it cannot hide the message.
            If DXSplashScreen.IsActive Then
                DXSplashScreen.Close()
            End If
            DXMessageBox.Show(ex.Message, "Atención")
        End Try


    End Sub

End Class
