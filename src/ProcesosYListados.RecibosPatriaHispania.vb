' Imports receipts for the insurer with code 0037 from a fixed-width text file the user picks,
' then saves those that pass validation. All lines are read first: each non-blank line becomes a
' ReciboAIncorporar, filled from the matched policy or marked with a rejection message. Only after
' the whole file is parsed are the correct receipts handed to GuardaRecibosEIAC, together with the
' insurer's and agents' commission lists loaded up front. A splash screen covers the work, and a
' final message box reports how many receipts were taken out of how many lines.
Imports DevExpress.Office.Drawing
Imports tsl5.Extensiones

Partial Public Class ProcesosYListados

   Public Shared Sub IncorporaRecibosPatriaHispania()

      Try

         Dim op As New Microsoft.Win32.OpenFileDialog
         ' ShowDialog returns a nullable Boolean, so comparing it with True is False both on
         ' cancel and when the dialog gives Nothing, and nothing is imported in either case.
         Dim rs As Boolean? = op.ShowDialog

         If rs = True Then
            'Comienza el arranque
            DevExpress.Xpf.Core.DXSplashScreen.Show(Of tsWPF.SplashScreenJalberen)(System.Windows.WindowStartupLocation.CenterScreen)
            DevExpress.Xpf.Core.DXSplashScreen.SetState("Incorporando ficheros Patria Hispania ...")

            ' The context is disposed by the Using block, so the save at the end must run inside
            ' it.
            Using ct = bdGestionSeltefen.gestionseltefenEntities.NuevoContextoCN(False, False, Nothing, True, Nothing)
            ' First throws if no company has code 0037, which sends control straight to the Catch
            ' block before any line is read.
            Dim Cia = ct.companias.First(Function(x) x.Codigo = "0037")

            Dim finrec As System.IO.TextReader = System.IO.File.OpenText(op.FileName) 'Abre el archivo que se ha seleccionado en el Openfiledialog

            Dim salir As String = ""
            Dim linea As String = ""

            Dim lrec = New List(Of bdGestionSeltefen.ReciboAIncorporar)


            Dim lDuracionesDC = ct.enumeraciones.Where(Function(x) x.gruposenumeraciones.Grupo = "DUR").ToList
            Dim idDur As Integer = ct.enumeraciones.First(Function(X) X.Codigo = "CABA.SUPL").idEnumeracion
            Dim l2Trimestral = ct.enumeraciones.Where(Function(x) x.gruposenumeraciones.Grupo = "TRC").ToList

            Dim lp = ct.polizassg.Include("entidadespolizas.entidades").Where(Function(x) x.idCompania = Cia.idCompania).ToList

            Dim lr = (From x In ct.recibos Where x.polizassg.idCompania = Cia.idCompania Select x.idRecibo, Codigorecibo = x.CodigoRecibo, x.NumeroRecibo, x.idPoliza, NumeroPoliza = x.polizassg.NumeroPoliza, NumeroSuplemento = x.polizassg.NumeroSuplemento, x.FechaEfecto, x.FechaVencimiento, x.FechaBaja).ToList
            Dim m_agentes = ct.agentes.ToList
            Dim m_subagentes = ct.subagentes.ToList
            Dim lramos = ct.ramos.ToList
            Dim lc = ct.comisionescompanias.Where(Function(x) CType(x.idCompania, Integer?) = Cia.idCompania).ToList
            Dim lca = ct.comisionesagentes.ToList

            Dim n As Integer = 0

            ' linea starts as an empty string so the loop is entered; ReadLine returns Nothing at
            ' end of file, which skips the body and ends the loop.
            Do While linea IsNot Nothing

               linea = finrec.ReadLine

               If linea IsNot Nothing AndAlso linea.Trim.Length > 0 Then

                  Dim recibo As New bdGestionSeltefen.ReciboAIncorporar()

                  ' Each record is added before validation, so rejected lines still count in the
                  ' final total.
                  lrec.Add(recibo)

                  recibo.Correcto = False

                  ' Fields are read by fixed positions; a line too short for any Substring throws,
                  ' and because saving only happens after the loop, one bad line aborts the whole
                  ' import.
                  Dim idpoliza = linea.Substring(7, 7)

                  Dim recibonum = linea.Substring(14, 9)

                  ' Amounts are stored as whole cents, so eleven digits such as 00000012345 become
                  ' 123.45.
                  Dim pagocia As Double = CDbl(linea.Substring(29, 11)) / 100

                  Dim LPrimaTotal As Double = pagocia

                  Dim contador As Integer = 0

                  Dim pagotomador As Double = CDbl(linea.Substring(40, 9)) / 100

                  Dim pagoagente As Double = CDbl(linea.Substring(49, 9)) / 100


                  Dim femision As DateTime
                  Dim origen As String = ""
                  Dim Cartera As Double = 0
                  Dim PrimaNeta As Double = 0
                  Dim Fraccionamiento As Double = 0
                  Dim Consorcio As Double = 0
                  Dim recargorecibo As Double = 0
                  Dim impuestos As Double = 0

                  ' The trimmed length picks the layout: up to 200 characters is the short form
                  ' with dates only, anything longer is the extended form with the breakdown
                  ' fields and shifted date positions. Dates are read as day, month, year.
                  If linea.Trim.Length <= 200 Then

                     recibo.Fecha_Efecto = New Date(CInt(linea.Substring(82, 4)), CInt(linea.Substring(80, 2)), CInt(linea.Substring(78, 2)))
                     recibo.Fecha_Vencimiento = New Date(CInt(linea.Substring(90, 4)), CInt(linea.Substring(88, 2)), CInt(linea.Substring(86, 2)))

                     femision = recibo.Fecha_Efecto

                     origen = linea.Substring(94, 1)

                  Else

                     recibo.Fecha_Efecto = New Date(CInt(linea.Substring(93, 4)), CInt(linea.Substring(91, 2)), CInt(linea.Substring(89, 2)))
                     recibo.Fecha_Vencimiento = New Date(CInt(linea.Substring(101, 4)), CInt(linea.Substring(99, 2)), CInt(linea.Substring(97, 2)))

                     femision = New Date(CInt(linea.Substring(234, 4)), CInt(linea.Substring(232, 2)), CInt(linea.Substring(230, 2)))

                     Cartera = CDbl(linea.Substring(105, 11)) / 100

                     PrimaNeta = CDbl(linea.Substring(116, 9)) / 100

                     Fraccionamiento = CDbl(linea.Substring(125, 9)) / 100

                     Consorcio = CDbl(linea.Substring(181, 11)) / 100

                     recargorecibo = CDbl(linea.Substring(192, 9)) / 100

                     impuestos = CDbl(linea.Substring(201, 9)) / 100

                     ' In the extended layout each base amount is increased by two breakdown
                     ' fields, e.g. pagocia 100 + Cartera 20 + Consorcio 5 gives 125, and the
                     ' total is the sum of the three adjusted amounts. In the short layout the
                     ' total stays equal to pagocia.
                     pagocia = pagocia + Cartera + Consorcio
                     pagotomador = pagotomador + PrimaNeta + recargorecibo
                     pagoagente = pagoagente + Fraccionamiento + impuestos

                     LPrimaTotal = pagocia + pagotomador + pagoagente

                     origen = linea.Substring(248, 1)

                  End If

                  Dim pagocia4trimestral As Double = 0
                  Dim pagocia2trimestral As Double = 0
                  Dim pagocia1trimestral As Double = 0

                  ' Or evaluates both sides; a line is only checked against the database when the
                  ' issue-date text is non-empty or pagocia is non-zero, otherwise it stays
                  ' incorrect with no message.
                  If femision.FechaHoraAstring <> "" Or pagocia <> 0 Then

                     ' The code is checked with the insurer prefix, so an existing receipt with
                     ' the same number is rejected.
                     If ct.recibos.Any(Function(x) x.CodigoRecibo = "0037/" + recibonum) Then

                        recibo.Mensaje = "RECIBO YA EXISTENTE: " + recibonum
                        recibo.Correcto = False

                     Else

                        Dim poliza = ObtenPoliza(ct, idpoliza)

                        If poliza Is Nothing Then

                           ' When ObtenPoliza returns Nothing the line is kept but marked
                           ' incorrect with this message.
                           recibo.Mensaje = "POLIZA NO EXISTE O CIA DISTINTA: " + idpoliza
                           recibo.Correcto = False

                        Else
                           recibo.Correcto = True
                           recibo.Mensaje = "RECIBO CORRECTO"
                           recibo.Número_Póliza = poliza.NumeroPoliza
                           recibo.Código_Recibo = recibonum

                           recibo.Fecha_Fichero = Now

                           ' The agent is read without a Nothing check, while the subagent is
                           ' optional and left empty when the policy has none.
                           recibo.Agente = poliza.agentes.Codigo
                           If poliza.subagentes IsNot Nothing Then

                              recibo.Subagente = poliza.subagentes.Codigo

                           End If

                           recibo.Matrícula = poliza.Matricula
                           recibo.Bienes_Asegurados = poliza.BienesAsegurados
                           recibo.Tomador = poliza.Tomador.RazonSocial

                           recibo.Tipo = "CARTERA"

                           recibo.Poliza = poliza

                           recibo.Ramo = poliza.ramos.Codigo

                           recibo.IBAN = poliza.IBAN

                           recibo.Total_Recibo = LPrimaTotal


                        End If

                     End If

                  End If

               End If
            Loop
            finrec.Close()

            ' The correct receipts are saved with the insurer's rates and the durations read above.
            Dim correctos = lrec.Where(Function(x) x.Correcto).ToList
            ' Only receipts marked correct are passed; the extra lists and flags are given empty
            ' or default values.
            bdGestionSeltefen.recibos.GuardaRecibosEIAC(ct, correctos, New List(Of String), New List(Of bdGestionSeltefen.ReciboAIncorporar), New List(Of bdGestionSeltefen.ReciboAIncorporar), False, Nothing, lc, lca, lDuracionesDC)

            DevExpress.Xpf.Core.DXSplashScreen.Close()
            ' The count shows saved receipts against all non-blank lines read.
            DevExpress.Xpf.Core.DXMessageBox.Show("Se han incorporado " & correctos.Count.ToString & " de " & lrec.Count.ToString & " recibos.", "Recibos Patria Hispania")
            End Using
         End If
      Catch ex As Exception
         ' Errors from any step, including parsing, are logged and the splash screen is closed
         ' before the message is shown, so the UI is not left blocked.
         FuncionesDinamicas.ErrorNoControladoAp("IncorporaRecibosPatriaHispana", ex)
         If DevExpress.Xpf.Core.DXSplashScreen.IsActive Then
            DevExpress.Xpf.Core.DXSplashScreen.Close()
         End If

         DevExpress.Xpf.Core.DXMessageBox.Show(ex.Message, "Error")
      End Try


   End Sub


End Class
