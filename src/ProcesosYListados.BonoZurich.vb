' Two spreadsheet procedures match each row of a user-chosen .xlsx against the policies of the
' company whose code is "0013". The first copies the policyholder's phone, email and IBAN from the
' database into the sheet. The second goes the other way: it writes the sheet's contact data into
' the policy entities, saves them, and records outcome columns in the sheet. Each procedure loads
' that company's policies into a list once, walks the rows until column A is empty, then offers to
' save and open the workbook. Any exception closes the splash screen and shows its message.
Imports bd = bdGestionSeltefen
Imports DevExpress.Spreadsheet
Imports tsl5.Extensiones

Partial Public Class ProcesosYListados

    ''' <summary>
    ''' Fills columns AA (phone), AB (email) and AC (IBAN) from the database; it only reads the
    ''' database and never saves it.
    ''' </summary>
    Public Shared Sub EstableceEmailyTelefonoBonoZurich_2020_05()

        Try
            ' The context and workbook are disposed on every exit, including the Catch path,
            ' because the Catch sits outside both Using blocks.
            Using gen = bd.gestionseltefenEntities.NuevoContextoCN
            Using workbook As Workbook = New Workbook()

            Dim openDialog As New Microsoft.Win32.OpenFileDialog()
            openDialog.CheckPathExists = True
            openDialog.Filter = "Documento .xlsx|*.xlsx"
            ' Cancelling the dialog skips all work and leaves the method silently.
            If openDialog.ShowDialog() = True Then
                DevExpress.Xpf.Core.DXSplashScreen.Show(Of tsWPF.SplashScreenJalberen)()
                DevExpress.Xpf.Core.DXSplashScreen.SetState("Rellenando excel ...")

                workbook.LoadDocument(openDialog.FileName, DocumentFormat.Xlsx)

                ' Data starts at sheet row 4; earlier rows are not read.
                Dim fila As Integer = 4

                ' First throws if no company has code "0013", and the Catch reports that to the
                ' user.
                Dim _idCompania = (From x In gen.companias Where x.Codigo = "0013").First.idCompania

                ' The policies are fetched once with entidadespolizas included, so each row is
                ' matched against this in-memory list instead of querying per row.
                Dim polizas As List(Of bd.polizassg) = (From x In gen.polizassg.Include("entidadespolizas") Where x.idCompania = _idCompania).ToList

                ' Do…Loop While processes the start row before any test, then continues while
                ' column A of the next row is non-empty.
                Do
                    DevExpress.Xpf.Core.DXSplashScreen.SetState("Rellenando excel fila " & fila.ToString)

                    ' Trims column U and drops its first three characters, e.g. " ABC123 " becomes
                    ' "123". A value shorter than three characters makes Substring throw and ends
                    ' the whole run.
                    Dim poliza As String = workbook.Worksheets(0).Cells("U" & fila.ToString).Value.ToString.Trim.Substring(3)

                    ' If several policies share the number, the first in list order is used.
                    Dim p = polizas.FirstOrDefault(Function(x) x.NumeroPoliza = poliza)
                    If p IsNot Nothing Then
                        ' Telefono1 is preferred and Telefono2 is used only when Telefono1 is
                        ' blank. The cell is left untouched when there is no policyholder or both
                        ' phones are empty.
                        If p.EntidadPolizaTomador IsNot Nothing AndAlso p.EntidadPolizaTomador.Telefono1.NothingAVacio.Trim() <> "" Then
                            workbook.Worksheets(0).Cells("AA" & fila.ToString).Value = p.EntidadPolizaTomador.Telefono1.NothingAVacio.Trim()
                        ElseIf p.EntidadPolizaTomador IsNot Nothing AndAlso p.EntidadPolizaTomador.Telefono2.NothingAVacio.Trim() <> "" Then
                            workbook.Worksheets(0).Cells("AA" & fila.ToString).Value = p.EntidadPolizaTomador.Telefono2.NothingAVacio.Trim()
                        End If

                        If p.EntidadPolizaTomador IsNot Nothing AndAlso p.EntidadPolizaTomador.Email.NothingAVacio.Trim <> "" Then
                            workbook.Worksheets(0).Cells("AB" & fila.ToString).Value = p.EntidadPolizaTomador.Email.NothingAVacio.Trim()
                        End If

                        ' An empty IBAN leaves AC unchanged, so existing sheet content survives.
                        If p.IBAN.NothingAVacio() <> "" Then
                            workbook.Worksheets(0).Cells("AC" & fila.ToString).Value = p.IBAN
                        End If
                    End If

                    fila += 1
                Loop While workbook.Worksheets(0).Cells("A" & fila.ToString).Value.ToString <> ""

                ' The splash screen is closed before the modal save dialog is shown.
                DevExpress.Xpf.Core.DXSplashScreen.Close()

                Dim savedialog As New Microsoft.Win32.SaveFileDialog()
                savedialog.FileName = "Bono Zurich 2020-05.xlsx"
                savedialog.Filter = "Archivo xlsx|*.xlsx"
                savedialog.DefaultExt = ".xlsx"
                ' Saving is optional; the saved file is then opened with its associated
                ' application.
                If savedialog.ShowDialog() = True Then
                    workbook.SaveDocument(savedialog.FileName, DocumentFormat.Xlsx)
                    System.Diagnostics.Process.Start(savedialog.FileName)
                End If
            End If
            End Using
            End Using
        Catch ex As Exception
            ' Closing only when the splash is active avoids failing when the error happened before
            ' it was shown.
            If DevExpress.Xpf.Core.DXSplashScreen.IsActive Then
                DevExpress.Xpf.Core.DXSplashScreen.Close()
            End If

            DevExpress.Xpf.Core.DXMessageBox.Show(ex.Message, "Error")
        End Try

    End Sub

    ''' <summary>
    ''' Writes the sheet's phone (AB), email (AC) and IBAN (AD) into matching policies, then reports
    ''' in AE–AI on the highest-supplement match. The database changes are committed before the save
    ''' dialog appears.
    ''' </summary>
    Public Shared Sub EstableceEmailyTelefonoBonoZurich_2020_05_EN_BD()

        Try
            Using gen = bd.gestionseltefenEntities.NuevoContextoCN
            Using workbook As Workbook = New Workbook()

            Dim openDialog As New Microsoft.Win32.OpenFileDialog()
            openDialog.CheckPathExists = True
            openDialog.Filter = "Documento .xlsx|*.xlsx"
            If openDialog.ShowDialog() = True Then
                DevExpress.Xpf.Core.DXSplashScreen.Show(Of tsWPF.SplashScreenJalberen)()
                DevExpress.Xpf.Core.DXSplashScreen.SetState("Rellenando excel ...")

                workbook.LoadDocument(openDialog.FileName, DocumentFormat.Xlsx)

                ' This sheet's data starts at row 2, and the policy number is read from column V.
                Dim fila As Integer = 2

                Dim idZurich = (From x In gen.companias Where x.Codigo = "0013").First.idCompania

                Dim polizas As List(Of bd.polizassg) = (From x In gen.polizassg.Include("entidadespolizas") Where x.idCompania = idZurich).ToList

                Do
                    DevExpress.Xpf.Core.DXSplashScreen.SetState("Rellenando excel fila " & fila.ToString)

                    ' Tracks whether the first matched policy changed at all; the flag feeds the
                    ' SI/NO column.
                    Dim sol As Boolean = False

                    Dim poliza As String = workbook.Worksheets(0).Cells("V" & fila.ToString).Value.ToString.Trim.Substring(3)
                    ' Descending supplement order puts the latest supplement at index 0, and only
                    ' that entry drives sol and the reported columns.
                    Dim Listapolizas = (From x In polizas Where x.NumeroPoliza = poliza Order By x.NumeroSuplemento Descending)

                    ' Fallback: when the stripped number matches nothing, the full trimmed cell
                    ' text is compared with NumeroBasePoliza instead.
                    If Listapolizas.Count = 0 Then
                        poliza = workbook.Worksheets(0).Cells("V" & fila.ToString).Value.ToString.Trim
                        Listapolizas = (From x In polizas Where x.NumeroBasePoliza = poliza Order By x.NumeroSuplemento Descending)
                    End If

                    If Listapolizas.Count > 0 Then
                        ' Every matching supplement receives the same data, not just the first.
                        For cont = 0 To Listapolizas.Count - 1
                            Dim polizaEncontrada As bd.polizassg = Listapolizas(cont)
                            Dim telefono As String = workbook.Worksheets(0).Cells("AB" & fila.ToString).Value.ToString.Trim

                            ' Plain And evaluates every operand. A phone containing "/" or "+" is
                            ' rejected entirely.
                            If telefono <> "" And polizaEncontrada.EntidadPolizaTomador IsNot Nothing And Not telefono.Contains("/") And Not telefono.Contains("+") Then
                                If cont = 0 Then
                                    sol = True
                                End If

                                ' An empty Telefono1 is filled first, then an empty Telefono2.
                                ' When both are set, Telefono1 is overwritten.
                                If polizaEncontrada.EntidadPolizaTomador.Telefono1.NothingAVacio = "" Then
                                    polizaEncontrada.EntidadPolizaTomador.Telefono1 = telefono.Acortar(20)
                                ElseIf polizaEncontrada.EntidadPolizaTomador.Telefono2.NothingAVacio = "" Then
                                    polizaEncontrada.EntidadPolizaTomador.Telefono2 = telefono.Acortar(20)
                                Else
                                    polizaEncontrada.EntidadPolizaTomador.Telefono1 = telefono.Acortar(20)
                                End If
                            End If

                            ' An email is only added when the policyholder has none; existing
                            ' emails are never replaced.
                            If polizaEncontrada.EntidadPolizaTomador IsNot Nothing AndAlso polizaEncontrada.EntidadPolizaTomador.Email.NothingAVacio.Trim = "" Then
                                Dim correo As String = workbook.Worksheets(0).Cells("AC" & fila.ToString).Value.ToString.Trim.Acortar(100)

                                ' In VB a Nothing string compares equal to "", so a null Email
                                ' also passes this check.
                                If correo <> "" AndAlso polizaEncontrada.EntidadPolizaTomador.Email = "" AndAlso correo.EsEmailValido Then
                                    polizaEncontrada.EntidadPolizaTomador.Email = correo
                                    If cont = 0 Then
                                        sol = True
                                    End If
                                Else
                                    If correo <> "" Then
                                        Debug.WriteLine("imprime")
                                    End If
                                End If
                            End If

                            ' The IBAN replaces any stored one whenever IBANCorrecto accepts it.
                            Dim _IBAN As String = workbook.Worksheets(0).Cells("AD" & fila.ToString).Value.ToString.Trim.Acortar(45)
                            If _IBAN <> "" AndAlso tsl5.Bancos.Genericas.IBANCorrecto(_IBAN) Then

                                polizaEncontrada.IBAN = _IBAN
                                If cont = 0 Then
                                    sol = True
                                End If
                            End If

                            ' Runs after the updates to index 0, so AF–AI show that policy's
                            ' resulting values, whether they are old or new.
                            If cont = 0 Then
                                workbook.Worksheets(0).Cells("AE" & fila.ToString).Value = If(sol, "SI", "NO")

                                workbook.Worksheets(0).Cells("AF" & fila.ToString).Value = (polizaEncontrada.EntidadPolizaTomador?.Telefono1).NothingAVacio.Trim()
                                workbook.Worksheets(0).Cells("AG" & fila.ToString).Value = (polizaEncontrada.EntidadPolizaTomador?.Telefono2).NothingAVacio.Trim()
                                workbook.Worksheets(0).Cells("AH" & fila.ToString).Value = (polizaEncontrada.EntidadPolizaTomador?.Email).NothingAVacio.Trim
                                workbook.Worksheets(0).Cells("AI" & fila.ToString).Value = polizaEncontrada.IBAN.NothingAVacio.Trim
                            End If
                        Next
                    End If

                    fila += 1
                Loop While workbook.Worksheets(0).Cells("A" & fila.ToString).Value.ToString <> ""

                DevExpress.Xpf.Core.DXSplashScreen.SetState("Guardando Cambios...")
                ' A single SaveChanges commits every row's edits together. An exception earlier in
                ' the loop means none are saved.
                gen.SaveChanges()

                DevExpress.Xpf.Core.DXSplashScreen.Close()

                Dim savedialog As New Microsoft.Win32.SaveFileDialog()
                savedialog.FileName = "Bono Zurich 2020-05.xlsx"
                savedialog.Filter = "Archivo xlsx|*.xlsx"
                savedialog.DefaultExt = ".xlsx"
                ' Cancelling here keeps the database changes that were already committed.
                If savedialog.ShowDialog() = True Then
                    workbook.SaveDocument(savedialog.FileName, DocumentFormat.Xlsx)
                    System.Diagnostics.Process.Start(savedialog.FileName)
                End If
            End If
            End Using
            End Using
        Catch ex As Exception
            ' This closes the splash screen after any failure, including in SaveChanges, before
            ' the message is shown.
            If DevExpress.Xpf.Core.DXSplashScreen.IsActive Then
                DevExpress.Xpf.Core.DXSplashScreen.Close()
            End If

            DevExpress.Xpf.Core.DXMessageBox.Show(ex.Message, "Error")
        End Try

    End Sub

End Class
