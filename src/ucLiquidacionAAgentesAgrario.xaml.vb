' Lists an insurance agent's pending agrarian commissions in a grid and settles the rows the user
' selects, grouped by agent. Loading starts in EstableceDCPrincipal, which calls
' ObtieneComisionesAsync; that calls ObtieneComisiones, which retries the stored query. Saving is
' taken over by the AntesGuardar handler. For each agent it posts a journal entry, creates an
' invoice-like liquidacionesagentes record, zips a PDF invoice and an Excel detail, and registers
' an email. It then writes a summary file and a SEPA 34.14 transfer XML through
' GeneraCuaderno3414. All queries share the bd context, which is assigned only by ObtieneBD, so
' that method must have run before any other member touches bd.
Imports bdGestionSeltefen
Imports DevExpress.Xpf.Bars
Imports DevExpress.Xpf.Core
Imports DevExpress.Xpf.Grid
Imports tsl5.Bancos
Imports tsl5.Datos
Imports tsl5.Extensiones.StringExtensions
Imports tsl5.SEPA3414
Imports tsWPF
Imports tsWPF.Utilidades
Imports tsZIP

Public Class ucLiquidacionAAgentesAgrario
    Inherits tsUserControl

    ''' <summary>
    ''' Entity context shared by every query and save in the control; it is set only in ObtieneBD.
    ''' </summary>
    Private bd As gestionseltefenEntities
    Public Overrides ReadOnly Property idRegistroAplicacionActual As String
        Get
            Return "LiquidacionAAgentesAgrario"
        End Get
    End Property
    Public Overrides ReadOnly Property DescripcionRegistro As String
        Get
            Return "Comisiones"
        End Get
    End Property
    Public Overrides ReadOnly Property NombreTablaBase As String
        Get
            Return "historicocomisiones"
        End Get
    End Property
    ''' <summary>
    ''' Left empty because the control loads no secondary data contexts.
    ''' </summary>
    Public Overrides Sub EstableceDataContextSecundarios(Optional Background As Boolean = False)


    End Sub
    Public Overrides Sub EstableceTitulo()
        Me.docpanel.Caption = "Liquidación de Comisiones a Agentes Agrario"
    End Sub

    ''' <summary>
    ''' Builds one grid column per historicocomisiones property, turns off automatic refresh and
    ''' registers gc as the selection grid. Selection mode starts checked and the save button is
    ''' shown because saving is what triggers the settlement.
    ''' </summary>
    Public Overrides Sub Cargado()
        Dim TipoBase As Type = GetType(historicocomisiones)
        gc.AgregaTodosCampos(TipoBase, False, True)
        HabilitarRefresco = False
        GridSeleccion = gc

        ContenedorAplicacion.btSeleccionar.IsChecked = True

        ContenedorAplicacion.btGuardar.IsVisible = True

    End Sub

    ''' <summary>
    ''' Returns Cargado straight away. In background mode the grid may still be empty at that point,
    ''' because ObtieneComisionesAsync fills it after its await. That method handles its own errors,
    ''' so this Try only sees failures raised before it starts.
    ''' </summary>
    Public Overrides Function EstableceDCPrincipal(Optional Background As Boolean = False, Optional FuerzaNuevo As Boolean = False, Optional Refrescar As Boolean = False) As Comun.EstadosAplicacion
        Try

            ObtieneComisionesAsync(bd, Background)
        Catch ex As Exception
            If DXSplashScreen.IsActive Then DXSplashScreen.Close()
            DXMessageBox.Show(ex.Message, "Error")
        End Try

        Return Comun.EstadosAplicacion.Cargado
    End Function
    Public Overrides Function ObtieneBD() As Object
        bd = gestionseltefenEntities.NuevoContexto(False, False, True, Nothing, True, Nothing)
        Return bd
    End Function
    ''' <summary>
    ''' Based on the "AP.CONTABILIDAD" permission for the current user, with delete and new turned
    ''' off, since the grid only shows rows produced by the pending-commissions query.
    ''' </summary>
    Public Overrides Function ObtienePermisos() As tsWPF.Permisos
        Dim p = Utilidades.ObtienePermisos(bd, "AP.CONTABILIDAD", Utilidades.dsc.idUsuario)
        p.Eliminar = False
        p.Nuevos = False
        Return p
    End Function


    Public Sub New()

        InitializeComponent()

    End Sub
    ''' <summary>
    ''' Link-cell handler. Only the numeropoliza column reacts, and it opens the agrarian policy
    ''' screen for the grid's current row, not necessarily the row of the clicked cell. Every other
    ''' column returns without doing anything.
    ''' </summary>
    Private Sub ap_Enlazar(Celda As EditGridCellData, Defecto As Boolean) Handles Me.Enlazar
        Dim hcs = CType(gc.CurrentItem, historicocomisiones)
        Select Case Celda.Column.FieldName.ToLower

            Case "numeropoliza"
                Dim ipol = hcs.idPolizaAgrario
                AbrirAp(New ucPolizaAgrario(ipol), "")
            Case Else
                Exit Sub
        End Select

    End Sub

    ''' <summary>
    ''' Runs the pending-commissions query with retries. The first three failures are swallowed and
    ''' retried. When err reaches 4, the last exception is rethrown, wrapped, so the query is tried
    ''' at most four times. Neither parameter affects the query; it always uses the bd field.
    ''' </summary>
    Public Function ObtieneComisiones(ByRef DataContext As Object, ByRef Background As Boolean) As List(Of historicocomisiones)
        Dim comisiones As List(Of historicocomisiones) = Nothing
        Dim err As Integer = 0
        Do
            Try

                comisiones = bd.ObtieneComisionesPendientesLiquidacionAgentesAgrario
                Exit Do
            Catch ex As Exception
                err += 1
                If err > 3 Then
                    Throw New Exception(ex.Message, ex)
                End If
            End Try
        Loop

        Return comisiones
    End Function
    ''' <summary>
    ''' Replaces the normal save with the whole settlement run. Cancelar is set before any check, so
    ''' every exit path, including errors, stops the base save.
    ''' </summary>
    Private Sub ucLiquidacionAAgentesAgrario_AntesGuardar(sender As Object, e As ItemClickEventArgs, ByRef Cancelar As Boolean, ByRef MensajesError As Hashtable, EliminacionManual As Integer) Handles Me.AntesGuardar

        Try
            Cancelar = True
            ' The selection is copied to a list up front, so later grid changes don't affect the
            ' groups being settled.
            Dim comisiones = gc.ElementosSeleccionados.Cast(Of historicocomisiones)().ToList
            If comisiones.Count = 0 Then
                DXMessageBox.Show("No se ha seleccionado ningún recibo")
                Exit Sub
            End If
            If gc.ItemsSource Is Nothing Then
                DXMessageBox.Show("No se ha seleccionado ningún recibo", "Atención")
                Exit Sub
            End If
            Dim cancelarSel As Boolean = False

            ' Asks where to write the SEPA file. The suggested path is in the user's Documents
            ' folder, with today's date in yyyyMMdd format in the name. A false dialog result ends
            ' the run before anything is written.
            Dim finxml = New dxwDatosTransferenciaSEPA(Environment.GetFolderPath(Environment.SpecialFolder.Personal) & "\PagoLiqAgentes-" & Today.ToString("yyyyMMdd") & ".xml")
            cancelarSel = finxml.ShowDialog
            If Not cancelarSel Then Exit Sub

            ' Dates come from the database server clock, not the local machine, so the fiscal-year
            ' lookup matches server time.
            Dim hoy = AhoraMysql(bd).Date

            ' The fiscal year must contain today and have no closing date. Without one, no entry
            ' can be posted, so the run aborts.
            Dim ejercicio = (From x In bd.ejercicioscontables Where x.FechaInicio <= hoy And x.FechaFin >= hoy And x.FechaCierre.HasValue = False Select x).FirstOrDefault
            If ejercicio Is Nothing Then
                Throw New Exception("No existe ningún ejercicio contable abierto para la fecha " & hoy.ToString)
            End If
            ' The mail account used for every email record this run creates; First throws if the
            ' code is missing.
            Dim cta_cliente = (From x In bd.cuentascorreo Where x.Codigo = "SEG.AGRARIOS").First()

            'agrupamos por agente

            Dim res = comisiones.GroupBy(Function(c) c.idCodigoAgente).OrderBy(Function(x) x.First.idCodigoAgente).ToList
            ' Each group's agent is taken from its first commission, as in the loop below.
            Dim agentes = res.Select(Function(x) x.First.agentes).ToList
            ' Every grouped agent needs an IRPF percentage, because the loop below reads
            ' IRPF.Value without checking it.
            If agentes.Any(Function(a) a.IRPF Is Nothing) Then
                Throw New Exception("Alguno de los agentes seleccionados no tienen asignados IRPF")
            End If
            ' Any agent whose selected commissions add up to zero or less blocks the whole run,
            ' and this check comes before any database write. Substring(2) drops the leading ", ":
            ' for agents A and B the text ", A, B" becomes "A, B".
            Dim importesCero = res.Where(Function(x) x.Sum(Function(y) y.TotalComisionAgente) <= 0).ToList

            If importesCero.Count > 0 Then
                Dim msg As String = ""
                For Each gr In importesCero
                    msg += ", " & gr.First.agentes.Nombre
                Next
                DXMessageBox.Show("Los agentes " & msg.Substring(2) & " tienen importes a liquidar menor o igual a 0", "Atención")
                Exit Sub
            End If

            ' IBANs are checked on fresh agent rows from the database, one per selected agent id,
            ' and any invalid IBAN aborts the run before anything is posted.
            Dim codigos_agentes_nopago = res.Select(Function(x) x.FirstOrDefault.idCodigoAgente).ToList
            Dim datosAgentes = (From x In bd.agentes Where codigos_agentes_nopago.Contains(x.idAgente)).ToList
            Dim agentesIbanIncorrecto = datosAgentes.Where(Function(x) Not IBANCorrecto(x.IBAN)).ToList
            If agentesIbanIncorrecto.Count > 0 Then
                Dim msg As String = ""
                For Each agente In agentesIbanIncorrecto
                    msg += ", " & agente.Codigo
                Next
                Throw New Exception("Los agentes " & msg.Substring(2) & "tienen un IBAN incorrecto")
            End If


            If Not DXSplashScreen.IsActive Then _
                DXSplashScreen.Show(Of SplashScreenJalberen)()
            DXSplashScreen.SetState("Liquidando polizas agrarios ...")

            Dim idEnumeracionLiquidacion As Integer = (From x In bd.enumeraciones Where x.Codigo = "TIPLIQAG.LIQUIDACION").First.idEnumeracion
            Dim Fecha_Generacion = AhoraMysql(bd)
            Dim idseriefactura As Integer = (From x In bd.seriesfacturas Where x.Serie = "01").First.idSerieFactura
            Dim idseriefacturaVARIOS As Integer = (From x In bd.seriesfacturas Where x.Serie = "02").First.idSerieFactura

            ' Reserves this run's generation number by incrementing and saving it at once. Every
            ' invoice created below is stamped with it, and so is the closing UPDATE. If the run
            ' fails later, the number stays used.
            Dim idenumeracionNumeroFactura As enumeraciones = (From x In bd.enumeraciones Where x.Codigo = "CONT.NUMGEN").First
            idenumeracionNumeroFactura.ValorNumerico1 += 1
            bd.SaveChanges()

            Dim pagos As New List(Of PagoAgente)

            ' Caches the fiscal year's accounts that the entries need. ObtieneCuentaAgente adds
            ' any agent account it creates to this list, so it isn't created twice.
            Dim cuentas_ejercicio = ejercicio.cuentas.Where(Function(y) y.NumeroCuenta.StartsWith("410") Or y.NumeroCuenta = "57200001" Or y.NumeroCuenta = "62300003" Or y.NumeroCuenta = "62300004" Or y.NumeroCuenta = "47500000").ToList
            Dim conceptos = bd.conceptosapuntes.ToList
            Dim lrnagentes = bd.agentes.ToList
            Dim idenumeracion_tipofic_adjcor = (From X In bd.enumeraciones Where X.Codigo = "TIPFIC.ADJCOR").First.idEnumeracion
            Dim plantillafacturaSinADCSEP34_14 = (From x In bd.plantillas Where x.Codigo = "FACTURASIVA").First.ficheros.Fichero
            Dim plantillafacturaADCSEP34_14 = (From x In bd.plantillas Where x.Codigo = "FACTURACIVA").First.ficheros.Fichero

            ' VAT percentage, used only for agents flagged SinAcreditacion.
            Dim PIVA = (From X In bd.enumeraciones Where X.Codigo = "CONF.PIVA").First.ValorNumerico1

            Dim emailAdm = (From x In bd.usuarios Where x.idUsuario = Utilidades.dsc.idUsuario).First.email
            Dim correosEnviados As New List(Of CorreoEnviado)


            Dim numeroProcesado As Integer = 0
            Dim NumeroReg As Integer = res.Count
            For Each ge In res
                numeroProcesado += 1 'para ir indicando por donde vamos
                ' The agent row is taken from the preloaded list by code, so later reads don't go
                ' back to the database.
                Dim ag = lrnagentes.First(Function(a) a.Codigo = ge.First.agentes.Codigo)

                DXSplashScreen.SetState("Liquidando Polizas Agrario Agente " & ag.Nombre & "(" & numeroProcesado.ToString & "/" & NumeroReg.ToString & ")")

                ' Amounts for one agent. With SinAcreditacion the gross is treated as
                ' VAT-inclusive: a gross of 121.00 at 21% gives a base of 100.00 and VAT of 21.00,
                ' then 15% IRPF gives 15.00 and a transfer of 106.00. Without the flag the base is
                ' the gross and VAT is 0: a gross of 100.00 with 15% IRPF transfers 85.00. Every
                ' step rounds to cents, with halves away from zero.
                Dim bruto = Math.Round(ge.Sum(Function(comge) comge.TotalComisionAgente), 2, MidpointRounding.AwayFromZero)
                Dim iva = 0.0R
                Dim bimp = 0.0R
                If ag.SinAcreditacion Then
                    bimp = Math.Round(bruto / (1 + PIVA.Value / 100), 2, MidpointRounding.AwayFromZero)
                    iva = Math.Round((bruto - bimp), 2, MidpointRounding.AwayFromZero)
                Else
                    bimp = bruto
                End If
                Dim irpf = Math.Round(bimp * ag.IRPF.Value / 100, 2, MidpointRounding.AwayFromZero)
                Dim Total = Math.Round(bimp + iva - irpf, 2, MidpointRounding.AwayFromZero)

                ' generar el asiento asociado a la liquidacion
                Dim asi As New asientos
                bd.asientos.AddObject(asi)
                With asi
                    .Fecha = hoy
                    .idEjercicio = ejercicio.idEjercicio
                    .Tipo = tiposasientos.Normal
                    .FechaIntroduccion = Now
                    .idUsuario = Utilidades.dsc.idUsuario
                End With

                'HABER
                Dim apteH1 As New apuntes
                With apteH1
                    .asientos = asi

                    Dim ctaAgente = ag.CuentaContableC
                    ' The agent's ledger account comes from the cache, from the database, or is
                    ' created if neither has it; the ctaAgente variable is never used.
                    .idCuenta = ObtieneCuentaAgente(bd, cuentas_ejercicio, ejercicio.idEjercicio, ag)
                    .Haber = Math.Round(Total, 2, MidpointRounding.AwayFromZero)
                    .Debe = 0
                    .Concepto = "LIQ SEG AGRARIOS " & ag.Nombre
                    .idConcepto = (From o In conceptos Where o.Codigo = "013").First.idConcepto
                End With
                asi.apuntes.Add(apteH1)
                ' The withholding line is only added when the agent's IRPF percentage is above
                ' zero, matching the expense account chosen below.
                If ag.IRPF.Value > 0 Then
                    Dim apteH4 As New apuntes
                    With apteH4
                        .asientos = asi
                        .idCuenta = (From c In cuentas_ejercicio Where c.NumeroCuenta = "47500000").First.idCuenta
                        .Haber = irpf
                        .Debe = 0
                        .Concepto = "LIQ SEG AGRARIOS " & ag.Nombre
                        .idConcepto = (From o In conceptos Where o.Codigo = "014").First.idConcepto
                    End With
                    asi.apuntes.Add(apteH4)
                End If

                'DEBE
                Dim apteD1 As New apuntes
                With apteD1

                    .asientos = asi
                    ' The expense account depends on whether the agent has IRPF withheld.
                    .idCuenta = (From c In cuentas_ejercicio Where c.NumeroCuenta = If(ag.IRPF.Value > 0, "62300003", "62300004")).First.idCuenta

                    .Debe = Math.Round(bimp + iva, 2, MidpointRounding.AwayFromZero)
                    .Haber = 0
                    .Concepto = "LIQ SEG AGRARIOS " & ag.Nombre
                    .idConcepto = (From o In conceptos Where o.Codigo = "013").First.idConcepto
                End With
                asi.apuntes.Add(apteD1)

                ' This debit and the next credit move the transfer amount out of the agent's
                ' account against the payment account, under concept "028".
                Dim apteD3 As New apuntes
                With apteD3
                    .asientos = asi
                    Dim ctaAgente = ag.CuentaContableC
                    .idCuenta = ObtieneCuentaAgente(bd, cuentas_ejercicio, ejercicio.idEjercicio, ag)

                    .Debe = Math.Round(Total, 2, MidpointRounding.AwayFromZero)
                    .Haber = 0
                    .Concepto = "LIQ SEG AGRARIOS " & ag.Nombre
                    .idConcepto = (From o In conceptos Where o.Codigo = "028").First.idConcepto
                End With
                asi.apuntes.Add(apteD3)

                Dim apteD4 As New apuntes
                With apteD4
                    .asientos = asi
                    .idCuenta = (From c In cuentas_ejercicio Where c.NumeroCuenta = "57200001").First.idCuenta

                    .Haber = Math.Round(Total, 2, MidpointRounding.AwayFromZero)
                    .Debe = 0
                    .Concepto = "LIQ SEG AGRARIOS " & ag.Nombre
                    .idConcepto = (From o In conceptos Where o.Codigo = "028").First.idConcepto
                End With
                asi.apuntes.Add(apteD4)
                ' The entry amount is the sum of its debits, 227.00 in the example above.
                asi.Importe = Math.Round(asi.apuntes.Sum(Function(y) y.Debe), 2, MidpointRounding.AwayFromZero)
                ' Saving here gives the entry its idAsiento, which the settlement record below
                ' stores.
                bd.SaveChanges()

                Dim nuevaFactura As New liquidacionesagentes
                bd.liquidacionesagentes.AddObject(nuevaFactura)
                With nuevaFactura
                    .idTipoLiquidacion = idEnumeracionLiquidacion
                    .idAgente = ag.idAgente

                    .Fecha = Fecha_Generacion
                    .ReferenciaHP = "*NUEVO*"
                    .NumeroGeneracion = idenumeracionNumeroFactura.ValorNumerico1

                    .BrutoComisiones = bruto
                    .BaseImponible = bimp
                    .PorcentajeIRPF = ag.IRPF
                    .IRPF = irpf
                    .IVA = iva
                    ' The VAT percentage is only stored when VAT was actually computed.
                    If .IVA <> 0 Then .PorcentajeIVA = PIVA

                    .Importe = Total
                    .idAsiento = asi.idAsiento
                    .FechaFactura = Fecha_Generacion

                    .CIF = ag.CIF
                    .RazonSocial = ag.Nombre
                    ' Settlements without VAT go to series "02", and those with VAT to series
                    ' "01".
                    .idSerieFactura = If(iva = 0, idseriefacturaVARIOS, idseriefactura)

                End With

                ' The number is computed from the record built above, so it has to come after the
                ' With block.
                nuevaFactura.NumeroFactura = nuevaFactura.ObtieneNumeroFactura

                ' Saving assigns idLiquidacionAgente, which the commissions and the Excel file
                ' name below use.
                bd.SaveChanges()

                ' Carries this agent's payment to the SEPA step, which later also links the
                ' settlement to the generated file.
                Dim el As New PagoAgente
                With el
                    .Agente = ag
                    .Liquidacion = nuevaFactura
                    .Importe = Math.Round(Total, 2, MidpointRounding.AwayFromZero)
                    .CodigoPago = nuevaFactura.NumeroFactura

                End With

                pagos.Add(el)

                'actualizamos el campo notificado
                For Each actual As historicocomisiones In ge
                    actual.fechaLiquidacion = Now
                    actual.numeroLiquidacion = nuevaFactura.idLiquidacionAgente.ToString
                Next

                ' enviamos correo de la liquidacion al agente
                Dim emailp = ag.Email
                Dim asuntoCorreo As String = "Liquidaciones Agrario(" & Now().Date.ToString("dd-MM-yyyy") & ")"
                Dim cuerpoCorreo As String = "Distinguidos Sres., Adjunto le remitimos listado comisiones de polizas de agrario, si procede, así como la factura correspondiente. La transferencia asciende a " & Total.ToString("c2") & "."
                ' If the agent's address list isn't valid, the mail goes to the current user's
                ' address instead, and the subject names the agent.
                If Not EsListaEmailsValida(emailp) Then
                    emailp = emailAdm
                    asuntoCorreo &= " (Agente " & ag.Nombre & " sin correo)"
                End If

                Dim ccfacturas = CombinacionCorrespondencia.Utilidades.ObtieneCCFacturaAG(nuevaFactura, False)

                Dim PlantillaCC As Byte() = Nothing
                ' Agents flagged SinAcreditacion, whose VAT is broken out, get the FACTURACIVA
                ' template; all others get FACTURASIVA.
                If ag.SinAcreditacion Then PlantillaCC = plantillafacturaADCSEP34_14 Else PlantillaCC = plantillafacturaSinADCSEP34_14
                Dim fras_pdf = Informes.GeneraPDF(PlantillaCC, ccfacturas).ToArray

                'generamos excel con el detalle

                Dim l As List(Of historicocomisiones) = ge.ToList
                ' Detail sheet with one row per settled commission, sorted by policy date; the
                ' last, unnamed field exists for that sort.
                Dim exc = (From p As historicocomisiones In l Select Compañia = p.polizasagrario.companias.Codigo, PlanLinea = p.polizasagrario.planeslineas.planLinea, NumeroPoliza = p.polizasagrario.poliza, Fecha_Poliza = p.polizasagrario.fechaPoliza,
                            Nombre_Asegurado = p.polizasagrario.entidades1.RazonSocial, Fraccionada = p.polizasagrario.Fraccio, Prima_Base_Calculo = p.primaBaseDeCalculo, p.comisionAgente, p.incentivoAgente,
                            p.TotalComisionAgente, p.polizasagrario.fechaPoliza).OrderBy(Function(x) x.fechaPoliza).ToList

                Dim excel_bytes = exc.IEnumerableAExcel

                Dim dictFich As New Dictionary(Of String, Byte())
                dictFich.Add("Factura " & nuevaFactura.NumeroFactura & ".pdf", fras_pdf)
                dictFich.Add("Liquidacion Agrario" & nuevaFactura.idLiquidacionAgente & ".xlsx", excel_bytes)
                ' The PDF and the Excel sheet are packed into one zip, and that zip is the
                ' attachment stored below.
                Dim zip_bytes = zip.ComprimirArchivos(dictFich)

                Dim facZIP As New ficheros
                With facZIP
                    .idTipo = idenumeracion_tipofic_adjcor
                    .NombreFichero = "Liquidación Agente Agrario -" & Date.Now.ToString("yyyyMMdd") & "-" & ag.Codigo & ".zip"
                    .Descripcion = "Liquidación Agente. " & ag.Codigo
                    .Fecha = Utilidades.AhoraMysql(bd)
                    .Fichero = zip_bytes
                End With
                bd.ficheros.AddObject(facZIP)
                ' Saving assigns the file's idFichero, which the email record needs.
                bd.SaveChanges()

                ' The id returned by GeneraRegistroCorreo is stored on the settlement and saved at
                ' the end of this iteration.
                nuevaFactura.IdCorreo = correos.GeneraRegistroCorreo(bd, asuntoCorreo, cuerpoCorreo, cta_cliente, emailp, "", "liquidaciones@correo.example", facZIP.idFichero, False, "", emailAdm)

                ' generamos un registro por cada agente con los totales liquidados a enviar
                Dim correoEnviado As New CorreoEnviado
                With correoEnviado
                    .Agente = ag.Nombre
                    .EmailDestino = emailp
                    .NumeroLiquidados = ge.Count
                    .ComisionAgenteLiquidados = Math.Round(ge.Sum(Function(y) y.TotalComisionAgente), 2, MidpointRounding.AwayFromZero)

                    .TotalLiquidadoAlAgente = bimp
                    .ImporteIRPF = irpf
                    .ImporteIVA = iva
                    .TotalTransferidoAlAgente = Math.Round(Total, 2, MidpointRounding.AwayFromZero)
                End With
                correosEnviados.Add(correoEnviado)


                ' Each agent's work is committed separately, so if a later agent fails, the agents
                ' already processed stay settled.
                bd.SaveChanges()

            Next

            DXSplashScreen.SetState("Generando correo resumen ...")

            ' envio correo resumen
            Dim bytesResumen = correosEnviados.IEnumerableAExcel
            Dim fichResumen As New ficheros With {.idTipo = idenumeracion_tipofic_adjcor, .NombreFichero = "ListadoLiquidacionesAgentesAgrario.xlsx", .Descripcion = "Listado LiquidacionesAgentes", .Fecha = Utilidades.AhoraMysql(bd), .Fichero = bytesResumen}
            bd.ficheros.AddObject(fichResumen)
            bd.SaveChanges()

            Dim asuntoResumen = "Listado de liquidaciones Agrario a agentes " & Date.Now.ToShortDateString
            ' The summary email goes to a fixed address, and emailAdm is overwritten so that
            ' address is used both as recipient and in the later argument.
            emailAdm = "liquidaciones@correo.example"
            correos.GeneraRegistroCorreo(bd, asuntoResumen, asuntoResumen, cta_cliente, emailAdm, "", "", fichResumen.idFichero, False, emailAdm, "")

            DXSplashScreen.SetState("Creando Fichero SEPA " & finxml.NombreFichero)
            ' Any existing file at the chosen path is deleted first, so the generator writes a new
            ' one.
            If IO.File.Exists(finxml.NombreFichero) Then IO.File.Delete(finxml.NombreFichero)

            GeneraCuaderno3414(pagos, finxml.NombreFichero, finxml.Fecha)
            Dim idTipoFichero = (From x In bd.enumeraciones Where x.Codigo = "TIPFIC.SEPA3414").First.idEnumeracion
            ' The generated XML is read back from disk and stored in the database, and every
            ' settlement in this run points to that one file record.
            Dim ficherotransSEPA As New ficheros With {.idTipo = idTipoFichero, .NombreFichero = "Transferencia-" & Now.ToString("yyyyMMdd") & ".xml", .Descripcion = "Transferencia SEPA Agentes 34.14", .Fecha = Fecha_Generacion, .Fichero = IO.File.ReadAllBytes(finxml.NombreFichero)}
            bd.ficheros.AddObject(ficherotransSEPA)

            For Each p In pagos
                p.Liquidacion.ficheros = ficherotransSEPA
            Next
            bd.SaveChanges()

            'actualizamos el registro actualizados
            bd.ExecuteStoreCommand("UPDATE registrosactualizados " &
                                   " SET FechaCreacion=Now() where FechaCreacion Is null and NumeroGeneracion={0};", idenumeracionNumeroFactura.ValorNumerico1)

            If DXSplashScreen.IsActive Then DXSplashScreen.Close()
            DXMessageBox.Show("Liquidación a Agentes Agrario realizada correctamente", "Atención")
            ' The grid is reloaded on the UI thread so the list reflects the settlement just made.
            ObtieneComisionesAsync(bd, False)

        Catch ex As Exception
            ' Changes saved before the error stay in the database; the error is logged through
            ' ErrorNoControladoAp and shown to the user.
            If DXSplashScreen.IsActive Then DXSplashScreen.Close()
            ErrorNoControladoAp(Me, ex)
            DXMessageBox.Show(ex.Message, "Error")
        End Try

    End Sub

    ''' <summary>
    ''' Finds the account for the agent's CuentaContableC: first in the cached list, then in the
    ''' database for the given fiscal year. Otherwise it creates the account and adds it to the
    ''' cache. Because the list is shared, the agent's second entry line finds the account the first
    ''' line created.
    ''' </summary>
    Private Function ObtieneCuentaAgente(ByVal bd As gestionseltefenEntities, ByRef ctas As List(Of cuentas), ByVal idejercicio As Integer, agente As agentes) As Integer
        Dim cta = ctas.FirstOrDefault(Function(c) c.NumeroCuenta = agente.CuentaContableC)
        If cta Is Nothing Then
            cta = bd.cuentas.FirstOrDefault(Function(x) x.NumeroCuenta = agente.CuentaContableC And x.idEjercicio = idejercicio)
            If cta Is Nothing Then
                cta = cuentas.CreaCuenta(bd, idejercicio, agente.CuentaContableC, agente.Nombre, "AGENTE")
                ctas.Add(cta)
            End If
        End If
        Return cta.idCuenta
    End Function
    ''' <summary>
    ''' Builds the ordering party from the company settings in enumeraciones and one beneficiary per
    ''' payment, then writes the SEPA 34.14 XML to FicheroXML. Fecha is passed for both dates
    ''' GeneraXML takes. Errors come back wrapped in a new exception.
    ''' </summary>
    Private Sub GeneraCuaderno3414(Pagos As List(Of PagoAgente), FicheroXML As String, Fecha As Date)


        Try

            Dim trans As New List(Of Beneficiario)

            Dim ord As New Ordenante

            Dim ibanOrdenante = bd.enumeraciones.First(Function(x) x.Codigo = "DATEMP.IBANR").ValorAlfabetico1
            Dim banco As bancos = Nothing
            ' For Spanish IBANs, the four characters after the country code and check digits are
            ' the bank code, which is used to look up the BIC. Other countries get no BIC.
            If ibanOrdenante.Substring(0, 2) = "ES" Then
                banco = bd.bancos.FirstOrDefault(Function(x) x.Codigo = ibanOrdenante.Substring(4, 4))
            End If
            ord.IBAN = ibanOrdenante

            If banco IsNot Nothing Then ord.BIC = banco.BIC


            ord.CIF = bd.enumeraciones.First(Function(x) x.Codigo = "DATEMP.CIF").ValorAlfabeticoLargo
            ord.DOMICILIO = bd.enumeraciones.First(Function(x) x.Codigo = "DATEMP.DOMICILIO").ValorAlfabeticoLargo
            ord.CPO = bd.enumeraciones.First(Function(x) x.Codigo = "DATEMP.CPO").ValorAlfabeticoLargo
            ord.NUMERO = ""
            ord.CIUDAD = bd.enumeraciones.First(Function(x) x.Codigo = "DATEMP.POBLACION").ValorAlfabeticoLargo
            ord.PAIS = "ES"

            ord.NOMBRE = "SELTEFEN"
            ord.ENELMISMODIA = True

            Dim lragentes = bd.agentes.ToList

            For Each pg In Pagos
                ' Beneficiary data is read from the current agent table, matched by the
                ' settlement's agent code, and the transfer reference is the invoice number.
                Dim agente = lragentes.First(Function(x) x.Codigo = pg.Liquidacion.agentes.Codigo)
                Dim ben As New Beneficiario
                ben.BIC = ""
                ben.CIF = agente.CIF
                ben.NOMBRE = agente.Nombre
                ben.IBAN = agente.IBAN
                ben.ImporteTransferencia = pg.Importe
                ben.IdentificacionPago = pg.CodigoPago
                ben.Proposito = ""
                trans.Add(ben)

            Next

            Dim d = AhoraMysql(bd)
            GeneraXML(ord, trans, FicheroXML, Fecha, Fecha)

        Catch ex As Exception
            Throw New Exception(ex.Message, ex)

        End Try
    End Sub
    ''' <summary>
    ''' Per-agent payment, passed from the settlement loop to the SEPA generator.
    ''' </summary>
    Private Class PagoAgente
        Public Property Agente As agentes
        Public Property Importe As Double
        Public Property CodigoPago As String
        Public Property Liquidacion As liquidacionesagentes
    End Class
    ''' <summary>
    ''' One row of the summary spreadsheet; the property names become its column headers.
    ''' </summary>
    Private Class CorreoEnviado
        Public Property Agente As String
        Public Property EmailDestino As String
        Public Property NumeroLiquidados As Integer
        Public Property NumeroRetornosComision As Integer
        Public Property ComisionAgenteLiquidados As Double
        Public Property RetornoComision As Double
        Public Property TotalLiquidadoAlAgente As Double
        Public Property ImporteIRPF As Double
        Public Property ImporteIVA As Double
        Public Property TotalTransferidoAlAgente As Double
    End Class

    ''' <summary>
    ''' In background mode the container is disabled while the query runs on a worker thread.
    ''' Otherwise a splash is shown and the query runs on the UI thread. Either way the result
    ''' becomes both the grid source and the DataContext. Finally always re-enables the container
    ''' and closes any splash, including after errors.
    ''' </summary>
    Public Async Sub ObtieneComisionesAsync(bd As gestionseltefenEntities, Background As Boolean)
        Try
            Dim lista As New List(Of historicocomisiones)
            If Background Then
                ContenedorAplicacion.IsEnabled = False
                Await Task.Run(Sub() lista = ObtieneComisiones(bd, Background))
            Else
                If Not DXSplashScreen.IsActive Then DXSplashScreen.Show(Of SplashScreenJalberen)()
                DXSplashScreen.SetState("Buscando Comisiones ...")
                lista = ObtieneComisiones(bd, Background)
            End If
            gc.ItemsSource = lista
            Me.DataContext = lista
        Catch ex As Exception
            If DXSplashScreen.IsActive Then DXSplashScreen.Close()
            DXMessageBox.Show(ex.Message, "Error")
        Finally
            ContenedorAplicacion.IsEnabled = True
            If DXSplashScreen.IsActive Then DXSplashScreen.Close()
        End Try
    End Sub
End Class
