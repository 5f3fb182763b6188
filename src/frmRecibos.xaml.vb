' Runs the commands a receipt screen raises through its EjecutarAccion event, branching on the
' action id. The branches print receipts and letters, fetch or rebuild a receipt's source
' document, replace a receipt with a new copy, record an agent payment regularization or create a
' charge entry. Most branches look up enumeration and template rows by fixed codes, merge the
' receipt into a PDF, write it to a temporary file and open it with the system's default handler.
' Several branches first call Guardar and go on only when it returns False. Printing branches add
' a receipt management record, so the action shows in the receipt history. Every exception reaches
' one handler, which closes an open splash screen and reports the error.
Imports System.Data.Objects
Imports System.Windows
Imports bdGestionSeltefen
Imports DevExpress.Xpf.Core
Imports AccesoWSZurichDocumentos

Partial Public Class ucRecibo
  Inherits tsWPF.tsUserControl


  ''' <summary>
  ''' Async so the insurer web service calls in the source-document branch can be awaited without
  ''' blocking the screen; the other branches contain no Await and run straight through.
  ''' </summary>
  Private Async Function uc_EjecutarAccionAsync(sender As Object, e As DevExpress.Xpf.Bars.ItemClickEventArgs, idAccion As Integer) As Task Handles Me.EjecutarAccion
    Try
      Select Case idAccion
        Case Accciones.ImprimirPlantillaRecibo
          Dim blnSalvado = True
          ' Guardar is called only while the screen is in consulta state; in any other state
          ' blnSalvado stays True and the letter is produced without saving.
          If Me.Estado = tsWPF.Comun.EstadosAplicacion.Consulta Then
            blnSalvado = Not Me.Guardar(Nothing, Nothing, False, True, 0)
          End If
          If blnSalvado Then
            ' These codes are looked up on each run; First throws if a code is missing, which
            ' sends control to the catch block.
            Dim idEnumTipoPlantillaBajaF = bd.enumeraciones.First(Function(X) X.Codigo = "TIPP.BA").idEnumeracion
            Dim idEnumTipoPlantillaPE = bd.enumeraciones.First(Function(X) X.Codigo = "TIPP.PE").idEnumeracion
            Dim recibo As recibos = Me.DataContext

            ' A wrong IBAN only raises a warning; the letter is still generated.
            If Not recibo.IBANCorrecto Then
              DevExpress.Xpf.Core.DXMessageBox.Show("Atención, el recibo no tiene un IBAN correcto.", "Advertencia")
            End If

            Dim plantillaReciboBajaF = bd.plantillas.First(Function(x) x.Codigo = "CR.CB.CL")
            Dim plantillaReciboDomiciliado = bd.plantillas.First(Function(x) x.Codigo = "CR.CD.CL")
            Dim plantillaReciboExtornoPagado = bd.plantillas.First(Function(x) x.Codigo = "CR.CPE.CL")
            Dim plantilla As plantillas

            ' The template follows the payment type: TIPP.BA gives CR.CB.CL, TIPP.PE gives
            ' CR.CPE.CL, and every other payment type falls back to the domiciled template
            ' CR.CD.CL.
            If recibo.idTipoPago = idEnumTipoPlantillaBajaF Then
              plantilla = plantillaReciboBajaF
            ElseIf recibo.idTipoPago = idEnumTipoPlantillaPE Then
              plantilla = plantillaReciboExtornoPagado
            Else
              plantilla = plantillaReciboDomiciliado
            End If

            Dim lstRecibos As New List(Of recibos)
            lstRecibos.Add(recibo)
            ' The merge helpers take a list, so the single receipt is wrapped in a one-item list
            ' before its merge data is built.
            Dim lstCCRecibos = CombinacionCorrespondencia.Utilidades.ObtieneCCRecibos(lstRecibos, False)

            Dim pdf = CombinacionCorrespondencia.Utilidades.FusionaPlantillaENPDF(plantilla.Plantilla, lstCCRecibos, False)
            Dim idTipoFichero = bd.enumeraciones.First(Function(X) X.Codigo = "TIPFIC.CAR").idEnumeracion

            ' The generated PDF is kept in the database as a letter-type file named from the
            ' receipt id, e.g. receipt 512 gives car-512.pdf.
            Dim ficheroRecibo = New ficheros With {
              .idTipo = idTipoFichero,
              .NombreFichero = "car-" & recibo.idRecibo & ".pdf",
              .Descripcion = "Carta aviso remesa",
              .Fecha = bd.AhoraMysql(),
              .Fichero = pdf
            }
            bd.ficheros.AddObject(ficheroRecibo)
            ' Saved before the management record is built, so the file row has its identifier when
            ' it is assigned to idFichero below.
            bd.GuardarCambios()
            'guardamos tb. en gestiones
            Dim idFichero = ficheroRecibo.idFicheroEnc
            'No se guarda el apunte.
            Dim GestionRecibo As New gestionesrecibos
            With GestionRecibo
              .idRecibo = recibo.idRecibo
              .idFichero = ficheroRecibo.idFichero
              .Tipo = TipoGestionEnum.ENVIADA_CARTA
              .FormaComunicacion = FormaComunicacionEnum.CARTA
              ' Enum names have their underscores turned into spaces, which gives the text
              ' "ENVIADA CARTA CARTA".
              .GestionesRealizadas = TipoGestionEnum.ENVIADA_CARTA.ToString.Replace("_", " ") & " " & FormaComunicacionEnum.CARTA.ToString.Replace("_", " ")
              .Fecha = bd.AhoraMysql
              .idUsuario = bdGestionSeltefen.Utilidades.dsc.idUsuario
            End With
            bd.gestionesrecibos.AddObject(GestionRecibo)
            bd.GuardarCambios()
            ' The PDF is opened from a randomly named temp file with the default viewer, and only
            ' after both rows are stored.
            Dim nombreFicheroTemporal = tsl5.Utilidades.ObtieneFicheroAleatorio("pdf")
            IO.File.WriteAllBytes(nombreFicheroTemporal, pdf)
            Process.Start(nombreFicheroTemporal)

            ' Reloads the control so the new management entry is shown.
            RefrescaUC(False, False)
          End If

          'IMPRIME DOCUMENTO ORIGINAL
        Case Accciones.ImprimirDocumentoOrigenRecibo

          ' Guardar only runs while the save button is enabled, and the action stops when that
          ' call returns True.
          If Me.ContenedorAplicacion.btGuardar.IsEnabled AndAlso Me.Guardar(Nothing, Nothing, False, True, 0) Then
            Exit Select
          End If
          ' A stored source document ends the branch early: the first one is opened and no
          ' template or service is used.
          If ra.documentospolizassg.Any Then

            Dim nombreFicheroTemporalPDFsg = tsl5.Utilidades.ObtieneFicheroAleatorio("pdf")
            IO.File.WriteAllBytes(nombreFicheroTemporalPDFsg, ra.documentospolizassg.First.ficheros.Fichero)
            Process.Start(nombreFicheroTemporalPDFsg)
            Exit Select
          End If

          ' Company code 0013 fetches the receipt from the insurer's web service; any other
          ' company is printed from a template named after its code.
          Dim codigoCompania = ra.polizassg.companias.Codigo
          Select Case codigoCompania
            Case "0013"
              'Obtenemos el recibo, comprobamos si tiene huella y si no tiene huella, obtenemos la politica y las condiciones.
              '1. Llamamos al servicio de obtener recibos
              '2. Obtenemos la huella
              '3. Llamamos al servicio de obtener politica
              '4. obtenemos los documentos que va adjuntos a la politica
              '5. relacionamos la huella del recibo
              '6. guardamos el recibo

              DXSplashScreen.Show(Of tsWPF.SplashScreenJalberen)(WindowStartupLocation.CenterScreen, Nothing, SplashScreenClosingMode.Default)
              DXSplashScreen.SetState("Obteniendo Recibo de ZURICH ...")

              Dim idEnumFicheroDocPol As Integer = bd.enumeraciones.Where(Function(x) x.Codigo = "TIPFIC.DOCPOL").First.idEnumeracion

              Dim poliza = ra.polizassg
              ' Configuration row CONF.0013 supplies both service constructor arguments, and its
              ' first value is also passed to the receipt lookup.
              Dim enumConfiguracionZurich = bd.enumeraciones.First(Function(x) x.Codigo = "CONF.0013")
              'Creamos una instancia del servicio
              Dim servicioRecibos As New ServicioRecibos(enumConfiguracionZurich.ValorAlfabetico1, enumConfiguracionZurich.ValorAlfabetico2)
              Dim servicioDocumentos As New ServicioDocumentos(enumConfiguracionZurich.ValorAlfabetico1, enumConfiguracionZurich.ValorAlfabetico2)
              Dim recibo = Await servicioRecibos.ObtenerReciboDuplicadoAsync(ra.NumeroRecibo, enumConfiguracionZurich.ValorAlfabetico1)
              ' The service expects a 14-character policy number, so e.g. 12345 becomes
              ' 00000000012345.
              Dim numPoliza = poliza.NumeroPoliza.PadLeft(14, "0"c)
              Dim responseDocumento = Await servicioDocumentos.DescargarDocumentoAsync("", recibo.documentCode, False, numPoliza, CType(recibo.policyVersion, Integer))

              ' The SHA1 hash of the downloaded bytes identifies the document, so downloading the
              ' same PDF again reuses the stored row instead of adding a second one.
              Dim huellaFichero = tsl5.crypt.SHA1(responseDocumento.documentFileContent.data)
              Dim documento = poliza.documentospolizassg.FirstOrDefault(Function(x) x.Hash = huellaFichero)
              ' For a new document, the PDF is stored as a file linked to the receipt and attached
              ' to the policy with type 10.
              If documento Is Nothing Then
                documento = New documentospolizassg
                Dim ficheroPDF = New ficheros With {
                  .Descripcion = "RECIBO",
                  .Fecha = Date.Now,
                  .idTipo = idEnumFicheroDocPol,
                  .Fichero = responseDocumento.documentFileContent.data,
                  .NombreFichero = "Recibo_" & recibo.documentCode & ".pdf",
                  .idAplicacion = ra.idRecibo
                }
                documento.Descripcion = "RECIBO"
                documento.ficheros = ficheroPDF
                documento.FechaComprobacion = Date.Now
                documento.Fecha = Date.Now
                documento.Codigo = recibo.documentCode
                documento.Hash = huellaFichero
                documento.Tipo = 10 ' 10 es el tipo de documento prueba de entrega
                documento.idRecibo = ra.idRecibo
                poliza.documentospolizassg.Add(documento)
              Else
                ' An existing match only gets its code and type refreshed; its stored file is kept
                ' as it is.
                documento.Codigo = recibo.documentCode
                documento.Tipo = 10 ' 10 es el tipo de documento prueba de entrega
              End If
              ' Saves the new or updated document row before the PDF is opened.
              bd.SaveChanges()

              'FIN DEL PROCESO
              Dim nombreFicheroTemporalPDF = tsl5.Utilidades.ObtieneFicheroAleatorio("pdf")
              IO.File.WriteAllBytes(nombreFicheroTemporalPDF, responseDocumento.documentFileContent.data)
              Me.GeneraGestionImpresionRecibo(bd, TipoGestionEnum.IMPRESO)
              ' The splash is closed before the viewer starts so it does not stay over the PDF.
              If DXSplashScreen.IsActive Then
                DXSplashScreen.Close()
              End If
              Process.Start(nombreFicheroTemporalPDF)
            Case Else
              Dim lstRecibos As New List(Of recibos)


              ' The template code is REC- plus the company code, e.g. company 0021 looks for
              ' REC-0021; without such a template the receipt cannot be printed.
              Dim plantilla = bd.plantillas.FirstOrDefault(Function(x) x.Codigo = "REC-" & codigoCompania)
              'Volvemos a cargar la plantilla basandonos en el código de la compañía

              If Not plantilla Is Nothing Then
                lstRecibos.Add(Me.ra)

                Dim lstCCRecibos = CombinacionCorrespondencia.Utilidades.ObtieneCCRecibos(lstRecibos, False)

                Dim pdf = CombinacionCorrespondencia.Utilidades.FusionaPlantillaENPDF(plantilla.Plantilla, lstCCRecibos, False)
                Dim nombreFicheroTemporalPDF = tsl5.Utilidades.ObtieneFicheroAleatorio("pdf")
                IO.File.WriteAllBytes(nombreFicheroTemporalPDF, pdf)
                Me.GeneraGestionImpresionRecibo(bd, TipoGestionEnum.IMPRESO)
                Process.Start(nombreFicheroTemporalPDF)

                Me.RefrescaUC(True, False)
              Else
                DevExpress.Xpf.Core.DXMessageBox.Show("No se puede imprimir recibo de esta compañía.")
              End If
          End Select

        Case Accciones.SustituirRecibo
          'Antes de sustituir hay que hacer algunas comprobaciones
          Dim idTipoPagoBanco = bd.enumeraciones.First(Function(x) x.Codigo = "TIPP.BA").idEnumeracion
          Dim idTipoPagoCompania = bd.enumeraciones.First(Function(x) x.Codigo = "TIPP.CIA").idEnumeracion
          Dim idTipoPagoFAE = bd.enumeraciones.First(Function(x) x.Codigo = "TIPP.FAE").idEnumeracion
          ' AndAlso binds tighter than OrElse, so the receipt is refused when it is not invoiced,
          ' already has a cancellation cause, is bank-paid without a bank return date, or is not
          ' bank-paid and already has a payment date.
          If ra.FechaFacturacion Is Nothing OrElse
            ra.idCausaBaja IsNot Nothing OrElse
            ra.idTipoPago = idTipoPagoBanco AndAlso ra.FechaDevolucionBanco Is Nothing OrElse
            ra.idTipoPago <> idTipoPagoBanco AndAlso ra.FechaPago IsNot Nothing Then
            DevExpress.Xpf.Core.DXMessageBox.Show("No se puede sustituir un recibo no facturado o que tenga fecha de baja, o que sea de tipo de pago banco y no esté devuelto, o que no sea tipo de pago banco y tenga fecha de pago", "atención")
          Else
            ' A separate context holds the copy, so its insert is saved apart from any changes
            ' pending in bd.
            Dim bdsg = BdGestionSeltefen.gestionseltefenEntities.NuevoContexto(True, False, True, Nothing, True, Me)
            Dim dxwTiposPago As New dxwTiposPago(bdsg)
            If dxwTiposPago.ShowDialog Then
              Dim ranuevo = bdsg.recibos.First(Function(x) x.idRecibo = Me.ra.idRecibo)
              ' Marking the loaded receipt as Added makes SaveChanges insert it as a new row with
              ' the copied values instead of updating the original.
              bdsg.ObjectStateManager.ChangeObjectState(ranuevo, EntityState.Added)
              ' The last character of CodigoRecibo decides the suffix of the new number.
              Dim letra = ranuevo.CodigoRecibo.Substring(ranuevo.CodigoRecibo.Length - 1, 1)
              If Not "01234567890".Contains(letra) Then
                ' A trailing letter is moved on to the next one: with CodigoRecibo P1/123A and
                ' NumeroRecibo 123A the new number is 123B.
                ranuevo.NumeroRecibo = ranuevo.CodigoRecibo.Split("/"c)(1).Substring(0, ranuevo.NumeroRecibo.Length - 1) & Chr(Asc(letra) + 1)
              Else
                ' A receipt without a letter suffix gets A, so P1/123 gives 123A.
                ranuevo.NumeroRecibo = ranuevo.CodigoRecibo.Split("/"c)(1) & "A"
              End If
              ' Clears the cancellation, remittance, return, payment and print data so the copy
              ' starts as a fresh receipt.
              ranuevo.FechaBaja = Nothing
              ranuevo.idCausaBaja = Nothing
              ranuevo.idRemesa = Nothing
              ranuevo.FechaDevolucionBanco = Nothing
              ranuevo.idCausaDevolucion = Nothing
              ranuevo.FechaPago = Nothing
              ranuevo.FechaImpresionTalon = Nothing
              ranuevo.idAsientoDevueltoBanco = Nothing
              ranuevo.FechaAsientoDevueltoBanco = Nothing
              ' Rebuilds the code with the original prefix, e.g. P1/123A becomes P1/123B.
              ranuevo.CodigoRecibo = ranuevo.CodigoRecibo.Split("/"c)(0) & "/" & ranuevo.NumeroRecibo
              ranuevo.idTipoPago = dxwTiposPago.idTipoPago
              ranuevo.IBAN = ranuevo.polizassg.IBAN
              ' Company and FAE payments clear the invoicing date; other payment types keep the
              ' copied one.
              If ranuevo.idTipoPago = idTipoPagoCompania OrElse
                ranuevo.idTipoPago = idTipoPagoFAE Then
                ranuevo.FechaFacturacion = Nothing
              End If
              ' The copy is saved first and only then is the original marked as replaced
              ' (CABA.SUST) with the current database time, so if this save throws the original is
              ' left unchanged.
              bdsg.SaveChanges()
              Me.ra.idCausaBaja = bd.enumeraciones.First(Function(x) x.Codigo = "CABA.SUST").idEnumeracion
              Me.ra.FechaBaja = tsl5.bbdd.AhoraMysql(bd)
              bd.GuardarCambios()
              ' Opens the new receipt in its own screen.
              FuncionesDinamicas.AbrirAp(New ucRecibo(ranuevo.idRecibo, Nothing, Nothing), "")
            End If
          End If

        Case Accciones.DevolucionPago


          Dim idCausaBajaDevolucionPago = bd.enumeraciones.First(Function(x) x.Codigo = "CABA.DES").idEnumeracion
          ' Three-state result: False when there is no FechaBaja, Nothing when there is a
          ' FechaBaja but no cause, and otherwise whether the cause is CABA.DES.
          Dim devolucionPago As Boolean? = If(
            ra.FechaBaja Is Nothing,
            False, If(
            ra.idCausaBaja Is Nothing,
            Nothing,
            ra.idCausaBaja = idCausaBajaDevolucionPago)
          )

          ' A Nothing value counts as False here, so the regularization is created only for a
          ' CABA.DES cancellation when the receipt has no pending regularization, one not yet
          ' liquidated.
          If devolucionPago AndAlso Not ra.regularizacionespagosagentes.Any(Function(X) X.idLiquidacionAgente Is Nothing) Then
            Dim regularizar = ra.regularizacionespagosagentes.FirstOrDefault(Function(x) x.idLiquidacionAgente Is Nothing AndAlso x.idAgente = ra.idAgente)

            If regularizar Is Nothing Then
              regularizar = New regularizacionespagosagentes
              bd.regularizacionespagosagentes.AddObject(regularizar)
            End If


            ' The regularization returns the agent's commission on this receipt, with a concept
            ' such as RECIBO P1/123 DEVOLUCION PAGO.
            With regularizar
              .idRecibo = Me.ra.idRecibo
              .Importe = Me.ra.ComisionAgente
              .idLiquidacionARRelacionada = Nothing
              .Tipo = RegularizacionesAgentesTipos.DEVOLUCION_PAGO
              .Concepto = "RECIBO " & ra.CodigoRecibo & " DEVOLUCION PAGO"
              .FechaCreacion = tsl5.bbdd.AhoraMysql(bd)
              .idAgente = ra.idAgente

            End With
            bd.GuardarCambios()
          Else
            ' The message depends on whether a pending regularization exists; without one, the
            ' refusal came from the cancellation check.
            If Not ra.regularizacionespagosagentes.Any(Function(X) X.idLiquidacionAgente Is Nothing) Then
              DevExpress.Xpf.Core.DXMessageBox.Show("No se puede realizar esta acción si el recibo no ha sido devuelto por descobro.", "Atención")
            Else
              DevExpress.Xpf.Core.DXMessageBox.Show("Ya se realizó una regularización que está pendiente al recibo", "Atención")
            End If
          End If
        Case Accciones.ImprimirRecibo, Accciones.ImprimirReciboConCorrectoraE
          ' Here Guardar is called whatever the button state, and printing happens only when it
          ' returns False.
          If Not Me.Guardar(Nothing, Nothing, False, True, 0) Then
            Dim reciboBase = DirectCast(Me.DataContext, recibos)

            Dim lstRecibos As New List(Of recibos)
            Dim codigoPlantilla As String
            ' ImprimirRecibo uses template IMPRECGEN; the corrector variant uses IMPRECGENC.
            If idAccion = Accciones.ImprimirRecibo Then
              'Recibo domiciliado con Importe,  Talón PDF
              codigoPlantilla = "IMPRECGEN"
            Else
              'Recibo domiciliado con IBAN, Talón PDF y pago a través de Correctora una trasferencia
              codigoPlantilla = "IMPRECGENC"
            End If
            Dim plantilla = bd.plantillas.FirstOrDefault(Function(x) x.Codigo = codigoPlantilla)
            lstRecibos.Add(reciboBase)
            Dim lstCCRecibos = CombinacionCorrespondencia.Utilidades.ObtieneCCRecibos(lstRecibos, False)
            Dim pdf = CombinacionCorrespondencia.Utilidades.FusionaPlantillaENPDF(plantilla.Plantilla, lstCCRecibos, False)
            ' The output file name is built from the policy number, and ObtieneFicheroNoExistente
            ' picks a name not already present in the temp folder.
            Dim nombreFicheroTemporalPDF = tsl5.Utilidades.ObtieneFicheroNoExistente(Comun.RutaTemporal, IO.Path.GetFileNameWithoutExtension(reciboBase.polizassg.NumeroPoliza), "pdf")
            IO.File.WriteAllBytes(nombreFicheroTemporalPDF, pdf)
            ' Logged as a generic print, apart from the IMPRESO entry written by the
            ' source-document branch.
            Me.GeneraGestionImpresionRecibo(bd, TipoGestionEnum.IMPRESO_GENERICO)
            Process.Start(nombreFicheroTemporalPDF)
          End If

        Case Accciones.ApunteCobradoEnCiaYaFact
          Me.GeneraApunteCobradoEnCiaYaFacturado(True)
      End Select
    Catch ex As Exception
      ' The splash may still be open if the service branch failed partway, so it is closed before
      ' the error is logged and shown.
      If DXSplashScreen.IsActive Then
        DXSplashScreen.Close()
      End If
      ErrorNoControladoAp(Me, ex)
      DevExpress.Xpf.Core.DXMessageBox.Show("Error " & ex.Message, "Error")
    End Try

  End Function


End Class
