' Builds Excel listings of lost-portfolio receipts and opens them, plus a helper that finds a
' policy by number. Each listing routine asks for dates in a dialog that repeats until the user
' cancels or fills them in, then shows a splash screen. It gets the workbook bytes from
' CarteraPerdida, writes them to a new file in the temporary folder and opens that file. On any
' exception the routine closes the splash if it is still open, logs the error and shows its
' message.
Imports bdGestionSeltefen
Imports System.IO
Imports System.Windows
Imports tsl5
Imports tsWPF
Imports PKICOAS
Imports TSpdfUtils
Imports tsZIP
Imports DevExpress.XtraPrinting
Imports DevExpress.Xpf.Spreadsheet
Imports DevExpress.Spreadsheet

Partial Public Class ProcesosYListados

    ''' <summary>
    ''' Returns the first policy with this number that has a FechaReciboCompania, belongs to company
    ''' code "0037" and has no FechaBaja, or Nothing if none qualifies. Expects a non-empty number,
    ''' because the leading-zero check reads its first character.
    ''' </summary>
    Private Shared Function ObtenPoliza(ByVal bd As gestionseltefenEntities, ByVal npo As String) As polizassg
        Dim pol As polizassg = Nothing
        Dim listPolizas As List(Of polizassg) = Nothing
        If Not bd.polizassg.Any(Function(x) x.NumeroPoliza = npo) Then
            ' Only when the exact number is absent is one leading zero stripped and the lookup
            ' retried, so "012345" can match a stored "12345". Only one zero is removed.
            If npo.Substring(0, 1) = "0" Then
                npo = npo.Substring(1)
                If bd.polizassg.Any(Function(x) x.NumeroPoliza = npo) Then
                    listPolizas = (From pzz In bd.polizassg Where pzz.NumeroPoliza = npo).ToList
                End If
            End If
        Else
            listPolizas = (From pzz In bd.polizassg Where pzz.NumeroPoliza = npo).ToList
        End If
        If listPolizas IsNot Nothing AndAlso listPolizas.Count > 0 Then
            For Each polz In listPolizas
                ' Once a policy is chosen, later rows are skipped, so the first qualifying one in
                ' query order wins.
                If pol Is Nothing Then
                    If polz.FechaReciboCompania IsNot Nothing And polz.companias.Codigo = "0037" And Not polz.FechaBaja.HasValue Then
                        pol = polz
                    End If
                End If
            Next
        End If
        Return pol
    End Function
#Region "Carteras Perdidas"

    Shared Sub GeneraExcelCarteraPerdidaEFAnt()
        Try
            Using bd = gestionseltefenEntities.NuevoContextoCN(False, False, Nothing, True, Nothing)

            Dim fi = New Date?(Today.AddMonths(-1))
            Dim ff = New Date?(Today)

            Dim cf As dxwIntervaloFechas
            Dim ok As Boolean?
            Dim bder As Boolean = False
            ' The dialog reappears when OK is pressed with either date empty. Cancel, or a Nothing
            ' result, ends the loop, and the check below then does nothing.
            While Not bder
                cf = New dxwIntervaloFechas(fi, ff, "Introduzca intervalo de Fechas", False, False)
                ok = cf.ShowDialog
                bder = If(ok Is Nothing OrElse Not ok, True, cf.FechaInicial IsNot Nothing And cf.FechaFinal IsNot Nothing)
            End While
            If ok IsNot Nothing AndAlso ok Then
                DevExpress.Xpf.Core.DXSplashScreen.Show(Of tsWPF.SplashScreenJalberen)(startupLocation:=WindowStartupLocation.CenterScreen)
                DevExpress.Xpf.Core.DXSplashScreen.SetState("Generando Listado ...")
                fi = cf.FechaInicial
                ff = cf.FechaFinal

                ' A Nothing result means no receipts were found. Exit Sub still disposes the
                ' context opened by Using.
                Dim excel = CarteraPerdida.GeneraExcelCarteraPerdidaEF(fi, ff)
                DevExpress.Xpf.Core.DXSplashScreen.Close()
                If excel Is Nothing Then
                    DevExpress.Xpf.Core.DXMessageBox.Show("No existen recibos de cartera perdida.", "Atención")
                    Exit Sub
                End If

                ' Uses the years of both dates, so 2023-05-01 to 2024-04-30 gives
                ' "CarteraPerdida-2023-2024".
                Dim rutaFichero = tsl5.Utilidades.ObtieneFicheroNoExistente(GestionSeltefen.Comun.RutaTemporal,
                                                                   "CarteraPerdida" & "-" & cf.FechaInicial.Value.Year.ToString & "-" & cf.FechaFinal.Value.Year.ToString, "xlsx")

                IO.File.WriteAllBytes(rutaFichero, excel)

                ' Opens the saved file with the application Windows associates with .xlsx.
                Process.Start(rutaFichero)
            End If
            End Using
        Catch ex As Exception
            ' Checks IsActive so the splash is closed only if it is still showing.
            If DevExpress.Xpf.Core.DXSplashScreen.IsActive Then DevExpress.Xpf.Core.DXSplashScreen.Close()
            ErrorNoControladoAp("GeneraExcelLiquidadoAgentesEF", ex)
            DevExpress.Xpf.Core.DXMessageBox.Show(ex.Message, "Error")
        End Try
    End Sub

    ''' <summary>
    ''' Single-date variant: asks for a start date and builds the listing through
    ''' CarteraPerdida.GeneraExcelCarteraPerdida.
    ''' </summary>
    Shared Sub GeneraExcelCarteraPerdidaEF()
        Try
            Using bd = gestionseltefenEntities.NuevoContextoCN(False, False, Nothing, True, Nothing)

            ' The default start date is thirteen months before today.
            Dim fi As Date? = Today.AddMonths(-13)

            Dim cf As dxwFecha
            Dim ok As Boolean?
            Dim bder As Boolean = False
            While Not bder
                cf = New dxwFecha(fi, "Fecha de inicio a comprobar", False)
                ok = cf.ShowDialog
                ' Same loop rule as the interval version, but only the one date must be filled in.
                bder = If(ok Is Nothing OrElse Not ok, True, cf.Fecha IsNot Nothing)
            End While
            If ok IsNot Nothing AndAlso ok Then
                DevExpress.Xpf.Core.DXSplashScreen.Show(Of tsWPF.SplashScreenJalberen)(startupLocation:=WindowStartupLocation.CenterScreen)
                DevExpress.Xpf.Core.DXSplashScreen.SetState("Generando Listado ...")
                fi = cf.Fecha

                Dim excel = CarteraPerdida.GeneraExcelCarteraPerdida(fi)
                DevExpress.Xpf.Core.DXSplashScreen.Close()
                If excel Is Nothing Then
                    DevExpress.Xpf.Core.DXMessageBox.Show("No existen recibos de cartera perdida.", "Atención")
                    Exit Sub
                End If

                ' Only the start year goes into the name, for example "CarteraPerdidaNueva-2023".
                Dim rutaFichero = tsl5.Utilidades.ObtieneFicheroNoExistente(GestionSeltefen.Comun.RutaTemporal,
                                                                   "CarteraPerdidaNueva" & "-" & cf.Fecha.Value.Year.ToString, "xlsx")

                IO.File.WriteAllBytes(rutaFichero, excel)
                Process.Start(rutaFichero)
            End If
            End Using
        Catch ex As Exception
            If DevExpress.Xpf.Core.DXSplashScreen.IsActive Then DevExpress.Xpf.Core.DXSplashScreen.Close()
            ErrorNoControladoAp("GeneraExcelLiquidadoAgentesEF", ex)
            DevExpress.Xpf.Core.DXMessageBox.Show(ex.Message, "Error")
        End Try
    End Sub

#End Region

End Class
