' Lists the receipts pending liquidation to agents in a DevExpress grid and, when the user saves a
' selection, liquidates them agent by agent. Loading runs from EstableceDCPrincipal through
' ObtieneRecibosAsync into ObtieneRecibos, and the result is bound to gc and to the DataContext.
' The AntesGuardar handler intercepts saving. It validates the selection, then for each agent
' posts an accounting entry, creates a liquidacionesagentes invoice tied to its receipts, stores a
' zipped PDF and Excel attachment and registers a mail. It finishes with one SEPA 34.14 transfer
' file for all agents, built by GeneraCuaderno3414. Every step shares the single context in bd,
' which ObtieneBD must set first, and the pending list is reloaded once a run succeeds.
Imports bdGestionSeltefen
Imports tsWPF
Imports tsl5
Imports tsl5.Extensiones
Imports System.Windows.Controls
Imports DevExpress.Xpf.Grid
Imports DevExpress.Xpf.Core
Imports System.Windows
Imports System.Linq
Imports System.Data.Objects.DataClasses
Public Class ucLiquidacionAAgentes
    Inherits tsUserControl

    ''' <summary>
    ''' Shared context used by every query and save in this control. It is only assigned in
    ''' ObtieneBD, so members that read it depend on that call having run.
    ''' </summary>
    Dim bd As gestionseltefenEntities

    Public Overrides ReadOnly Property idRegistroAplicacionActual As String
        Get
            Return "LiquidacionAAgentes"
        End Get
    End Property

    Public Overrides ReadOnly Property DescripcionRegistro As String
        Get
            Return "Recibos"
        End Get
    End Property

    Public Overrides ReadOnly Property NombreTablaBase As String
        Get
            Return "recibos"
        End Get
    End Property

    Public Overrides Sub EstableceDataContextSecundarios(Optional Background As Boolean = False)

    End Sub

    Public Overrides Sub EstableceTitulo()
        Me.docpanel.Caption = "Liquidación de Recibos a Agentes"
    End Sub

    ''' <summary>
    ''' Builds the grid columns from every field of vf_recibosextendidos and turns off refreshing.
    ''' Selection mode is switched on because the liquidation works only on the rows in
    ''' gc.ElementosSeleccionados.
    ''' </summary>
    Public Overrides Sub Cargado()
        Dim t As Type = GetType(bdGestionSeltefen.vf_recibosextendidos)
        Me.gc.AgregaTodosCampos(t, False, True)


        HabilitarRefresco = False
        GridSeleccion = gc
        ContenedorAplicacion.btSeleccionar.IsChecked = True
        ContenedorAplicacion.btGuardar.IsVisible = True
    End Sub

    ''' <summary>
    ''' Starts the load and returns ValidoParaEditar at once without waiting for it.
    ''' ObtieneRecibosAsync is an Async Sub, so this Try only sees errors raised before its first
    ''' Await; later errors are handled inside that method.
    ''' </summary>
    Public Overrides Function EstableceDCPrincipal(Optional Background As Boolean = False, Optional FuerzaNuevo As Boolean = False, Optional Refrescar As Boolean = False) As tsWPF.Comun.EstadosAplicacion
        Try
            ObtieneRecibosAsync(bd, Background)
        Catch ex As Exception
            If DXSplashScreen.IsActive Then DXSplashScreen.Close()
            DXMessageBox.Show(ex.Message, "Error")
        End Try
        Return tsWPF.Comun.EstadosAplicacion.ValidoParaEditar
    End Function

    ''' <summary>
    ''' Creates a new context and keeps it in bd, the same instance that is returned, so later
    ''' queries and saves go through it.
    ''' </summary>
    Public Overrides Function ObtieneBD() As Object
        Me.bd = gestionseltefenEntities.NuevoContexto(False, False, True, Nothing, True, Nothing)
        Return bd
    End Function


    ''' <summary>
    ''' Takes the permissions of the current user on AP.CONTABILIDAD, then always forbids deleting
    ''' and creating records, whatever those permissions allowed.
    ''' </summary>
    Public Overrides Function ObtienePermisos() As tsWPF.Permisos
        Dim permisos As tsWPF.Permisos = bdGestionSeltefen.Utilidades.ObtienePermisos(bd, "AP.CONTABILIDAD", bdGestionSeltefen.Utilidades.dsc.idUsuario)
        permisos.Eliminar = False
        permisos.Nuevos = False
        Return permisos
    End Function

    Sub New()
        ' Llamada necesaria para el diseñador.
        InitializeComponent()
        ' Agregue cualquier inicialización después de la llamada a InitializeComponent().
    End Sub

    ''' <summary>
    ''' Opens a detail screen for the current grid row when the bound cell belongs to a link column.
    ''' The field name is lower-cased first, so the match ignores case. Other columns do nothing.
    ''' </summary>
    Private Sub ap_Enlazar(Celda As EditGridCellData, Defecto As Boolean) Handles MyBase.Enlazar
        Dim item = CType(gc.CurrentItem, vf_recibosextendidos)
        Select Case Celda.Column.FieldName.ToLower
            Case "codigorecibo"
                Dim idRecibo = item.idRecibo
                AbrirAp(New ucRecibo(idRecibo, Nothing, Nothing), "")

            Case "numeropoliza"
                Dim idPoliza = item.idPoliza
                AbrirAp(New ucPolizaSG(idPoliza, Nothing, Nothing), "")
        End Select
    End Sub

    ''' <summary>
    ''' Reads the pending receipts through the field bd. The DataContext and Background arguments do
    ''' not affect the query.
    ''' </summary>
    Public Function ObtieneRecibos(ByRef DataContext As Object, ByRef Background As Boolean) As List(Of bdGestionSeltefen.vf_recibosextendidos)
        Dim lst As List(Of bdGestionSeltefen.vf_recibosextendidos) = Nothing

        ' Retries immediately with no delay. The first failure sets i to 1, and the fourth sets it
        ' to 4, which passes i > 3 and rethrows. That gives at most four attempts, with the last
        ' error kept as the inner exception.
        Dim i As Integer = 0
        Do
            Try
                lst = bd.ObtieneRecibosPendientesLiquidacionAgentes
                Exit Do
            Catch ex As Exception
                i += 1
                If i > 3 Then
                    Throw New Exception(ex.Message, ex)
                End If
            End Try
        Loop

        Return lst
    End Function

    ''' <summary>
    ''' Loads the receipts and binds them. With Background set, the container is disabled and the
    ''' query runs on a thread-pool task. Otherwise a splash screen is shown and the query runs on
    ''' the calling thread.
    ''' </summary>
    Public Async Sub ObtieneRecibosAsync(bd As gestionseltefenEntities, Background As Boolean)
        Try
            Dim lst As New List(Of bdGestionSeltefen.vf_recibosextendidos)
            If Background Then
                ContenedorAplicacion.IsEnabled = False
                Await Task.Run(Sub() lst = ObtieneRecibos(bd, Background))
            Else
                If Not DXSplashScreen.IsActive Then DXSplashScreen.Show(Of tsWPF.SplashScreenJalberen)(WindowStartupLocation.CenterScreen)
                DXSplashScreen.SetState("Buscando Recibos ...")
                lst = ObtieneRecibos(bd, Background)
            End If
            ' Binding happens after the Await returns, so it runs back on the UI context and not
            ' on the worker thread.
            gc.ItemsSource = lst
            Me.DataContext = lst
        Catch ex As Exception
            If DXSplashScreen.IsActive Then DXSplashScreen.Close()
            DXMessageBox.Show(ex.Message, "Error")
        Finally
            ContenedorAplicacion.IsEnabled = True
            If DXSplashScreen.IsActive Then DXSplashScreen.Close()
        End Try
    End Sub


    ''' <summary>
    ''' Holds one agent's payment for the SEPA file: the amount to transfer, the invoice number used
    ''' as payment reference, and the liquidation that later gets the SEPA file attached.
    ''' </summary>
    Private Class PagoAgente
        Public Property Agente As bdGestionSeltefen.agentes
        Public Property Importe As Double
        Public Property CodigoPago As String
        Public Property Liquidacion As liquidacionesagentes
    End Class

    ''' <summary>
    ''' One summary row per liquidated agent. The rows are turned into the summary workbook.
    ''' TotalLiquidadoAlAgente holds the taxable base, not the transferred amount.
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
    ''' Runs the whole liquidation when the user saves. Validation happens first: empty selection,
    ''' cancelled SEPA dialog, no open fiscal year, non-positive totals and bad IBANs all exit
    ''' before anything is written. After that, each agent is saved separately inside the loop. If a
    ''' later agent fails, the earlier agents' entries and invoices stay saved, and no SEPA file is
    ''' produced.
    ''' </summary>
    Private Sub ucLiquidacionAAgentes_AntesGuardar(sender As Object, e As DevExpress.Xpf.Bars.ItemClickEventArgs, ByRef Cancelar As Boolean, ByRef MensajesError As Hashtable, EliminacionManual As Integer) Handles MyBase.AntesGuardar
        Try
            ' Sets the caller's Cancelar flag before any work. Every exit path, including early
            ' returns and exceptions, therefore reports the normal save as cancelled. The
            ' liquidation persists only through its own SaveChanges calls.
            Cancelar = True

            Dim recibos = gc.ElementosSeleccionados.Cast(Of vf_recibosextendidos).ToList

            If recibos.Count = 0 Then
                DXMessageBox.Show("No se ha seleccionado ningún recibo")
                Exit Sub
            End If

            If gc.ItemsSource Is Nothing Then
                DXMessageBox.Show("No se ha seleccionado ningún recibo", "Atención")
                Exit Sub
            End If

            Dim GenerarFicheroSepa As Boolean = False
            Dim datostransferencia As New dxwDatosTransferenciaSEPA(System.Environment.GetFolderPath(
                                                                    Environment.SpecialFolder.MyDocuments) &
                                                                    "\PagoLiqAgentes-" & Today.ToString(
                                                                    "yyyyMMdd") & ".xml")
            ' The dialog proposes MyDocuments\PagoLiqAgentes-yyyyMMdd.xml for the SEPA file.
            ' Declining it ends the operation before anything is written.
            GenerarFicheroSepa = datostransferencia.ShowDialog.Value
            If Not GenerarFicheroSepa Then Exit Sub

            ' Uses the database server's date, not the local clock. The fiscal year must contain
            ' that date and must have no closing date.
            Dim FechaLiquidacion As Date = tsl5.bbdd.AhoraMysql(bd).Date
            Dim ejercicio As ejercicioscontables = bd.ejercicioscontables.FirstOrDefault(Function(x) x.FechaInicio <= FechaLiquidacion And x.FechaFin >= FechaLiquidacion And x.FechaCierre.HasValue = False)
            If ejercicio Is Nothing Then Throw New Exception("No existe ningún ejercicio contable abierto para la fecha " & FechaLiquidacion.ToString)

            Dim CorreoContabilidad = bd.cuentascorreo.First(Function(x) x.Codigo = "SEG.GENERALES")

            ' One group per agent code, ordered by code. That order drives the accounting, the
            ' mails, the summary rows and the SEPA beneficiaries.
            Dim AgentesAgrupados As List(Of IGrouping(Of String, vf_recibosextendidos)) = recibos.GroupBy(Function(x) x.CodigoAgente).OrderBy(Function(x) x.First.CodigoAgente).ToList
            ' A group whose receipt amounts add up to zero or less blocks the whole run. For two
            ' such agents A and B, the string builds as ", A, B" and Substring(2) trims it to "A,
            ' B".
            Dim PosibleProblemaImportes = AgentesAgrupados.Where(Function(x) x.Sum(Function(y) y.ImporteALiquidarAgente) <= 0).ToList
            If PosibleProblemaImportes.Count > 0 Then
                Dim NombresAgentes As String = ""
                For Each x In PosibleProblemaImportes
                    NombresAgentes &= ", " & x.First.Agente
                Next
                Throw New Exception("Los agentes " & NombresAgentes.Substring(2) & " tienen importes a liquidar menor o igual a 0")
            End If

            Dim idsAgentes As List(Of Integer) = AgentesAgrupados.Select(Function(x) x.FirstOrDefault.idAgente.Value).ToList
            Dim AgentesPosibleProblemaImportes As List(Of agentes) = bd.agentes.Where(Function(x) idsAgentes.Contains(x.idAgente)).ToList
            ' The IBAN is checked on the agents table, not on the grid rows. The same table
            ' supplies the beneficiary IBAN in GeneraCuaderno3414.
            Dim AgentesProblemaIBAN As List(Of agentes) = AgentesPosibleProblemaImportes.Where(Function(x) Not tsl5.Bancos.Genericas.IBANCorrecto(x.IBAN)).ToList
            If AgentesProblemaIBAN.Count > 0 Then
                Dim NombresAgentes As String = ""
                For Each x In AgentesProblemaIBAN
                    NombresAgentes &= ", " & x.Codigo
                Next
                Throw New Exception("Los agentes " & NombresAgentes.Substring(2) & " tienen un IBAN incorrecto")
            End If

            If Not DXSplashScreen.IsActive Then DXSplashScreen.Show(Of tsWPF.SplashScreenJalberen)(WindowStartupLocation.CenterScreen)
            DXSplashScreen.SetState("Liquidando Recibos ...")
            Dim idTipoLiquidacion As Integer = bd.enumeraciones.First(Function(x) x.Codigo = "TIPLIQAG.LIQUIDACION").idEnumeracion
            Dim FechaFactura As Date = tsl5.bbdd.AhoraMysql(bd)
            ' Reserves one generation number for the whole run. It is saved at once, and every
            ' invoice created below shares it. The final UPDATE matches on the same number.
            Dim nfactura As enumeraciones = bd.enumeraciones.First(Function(x) x.Codigo = "CONT.NUMGEN")
            nfactura.ValorNumerico1 += 1

            bd.SaveChanges()

            Dim PagosAgentes As New List(Of PagoAgente)
            ' Caches the fiscal year's accounts beginning with 410 plus the four fixed accounts
            ' used below. A missing fixed account makes First throw in the loop.
            Dim CuentasEjercicio As List(Of bdGestionSeltefen.cuentas) = ejercicio.cuentas.Where(Function(x) x.NumeroCuenta.StartsWith("410") Or x.NumeroCuenta = "57200001" Or x.NumeroCuenta = "62300001" Or x.NumeroCuenta = "62300002" Or x.NumeroCuenta = "47500000").ToList
            Dim ConceptosContables As List(Of conceptosapuntes) = bd.conceptosapuntes.ToList
            Dim TodosAgentes As List(Of agentes) = bd.agentes.ToList
            Dim idTipoFichero_AdjuntoCorreo As Integer = bd.enumeraciones.First(Function(X) X.Codigo = "TIPFIC.ADJCOR").idEnumeracion
            Dim fBaseLiquidacion As Byte() = bd.plantillas.First(Function(x) x.Codigo = "FACTURASIVA").ficheros.Fichero
            Dim fBaseLiquidacionGrupo As Byte() = bd.plantillas.First(Function(x) x.Codigo = "FACTURACIVA").ficheros.Fichero
            Dim EmailMaestro As String = bd.usuarios.First(Function(x) x.idUsuario = bdGestionSeltefen.Utilidades.dsc.idUsuario).email
            Dim correosenviados As New List(Of CorreoEnviado)
            Dim contador As Integer = 0
            Dim totalAgentes As Integer = AgentesAgrupados.Count
            ' Percentage used only for agents flagged SinAcreditacion, where the total is treated
            ' as VAT-inclusive.
            Dim parametroPorcentajeIVA_TMP As Double? = bd.enumeraciones.First(Function(X) X.Codigo = "CONF.PIVA").ValorNumerico1
            Dim idseriefacturabase As Integer = bd.seriesfacturas.First(Function(x) x.Serie = "01").idSerieFactura
            Dim idseriefacturagrupo As Integer = bd.seriesfacturas.First(Function(x) x.Serie = "02").idSerieFactura
            For Each k In AgentesAgrupados
                contador += 1
                Dim objagente = TodosAgentes.First(Function(x) x.Codigo = k.First.CodigoAgente)
                DXSplashScreen.SetState("Liquidando Recibos Agente " & objagente.Nombre & "(" & contador.ToString & "/" & totalAgentes.ToString & ")")
                ' Rounded to cents with AwayFromZero, as are all amounts below, so each amount in
                ' the entry and the invoice is exact to two decimals.
                Dim ImporteTotal As Double = Math.Round(k.Sum(Function(x) x.ImporteALiquidarAgente), 2, MidpointRounding.AwayFromZero)

                Dim ImporteIVA_TMP As Double = 0
                Dim BaseImponible_TMP As Double = 0

                ' With a percentage of 21 and a total of 121.00, the base is 121.00 / 1.21 =
                ' 100.00 and VAT is 21.00. Agents without the flag have base equal to total and
                ' zero VAT.
                If objagente.SinAcreditacion Then
                    BaseImponible_TMP = Math.Round(ImporteTotal / (1 + parametroPorcentajeIVA_TMP.Value / 100), 2, MidpointRounding.AwayFromZero)
                    ImporteIVA_TMP = Math.Round(ImporteTotal - BaseImponible_TMP, 2, MidpointRounding.AwayFromZero)
                Else
                    BaseImponible_TMP = ImporteTotal
                End If
                ' The withholding is worked out on the base, not on the total. With 15 on a base
                ' of 100.00, the withholding is 15.00 and the transfer is 100.00 + 21.00 - 15.00 =
                ' 106.00. An agent with no IRPF value has no withholding, as below.
                Dim IRPF_TMP As Double = Math.Round(BaseImponible_TMP * objagente.IRPF.GetValueOrDefault() / 100, 2, MidpointRounding.AwayFromZero)
                ' With no VAT, a total of 200.00 and IRPF 7, the withholding is 14.00 and the
                ' transfer is 186.00.
                Dim TotalLiquidar_TMP As Double = Math.Round(BaseImponible_TMP + ImporteIVA_TMP - IRPF_TMP, 2, MidpointRounding.AwayFromZero)

                '''''''''''''''''''''''''''''' Preparar el asiento
                Dim asiento As New asientos
                ' Lines are added to the entry in order; for the worked case, debits 200.00 plus
                ' 186.00 and credits 186.00, 14.00 and 186.00 balance at 386.00. In general, base
                ' plus VAT equals transfer plus withholding, so debits and credits match.
                bd.asientos.AddObject(asiento)
                With asiento
                    .Fecha = FechaLiquidacion
                    .idEjercicio = ejercicio.idEjercicio
                    .Tipo = tiposasientos.Normal
                    .FechaIntroduccion = Now
                    .idUsuario = bdGestionSeltefen.Utilidades.dsc.idUsuario
                End With

                '''''''''' Cuenta Seguros Generales
                Dim lineaapunte As New apuntes
                ' ObtieneCuentaAgente may create the agent's account. The second call for the same
                ' agent then finds it in CuentasEjercicio.
                With lineaapunte
                    .asientos = asiento
                    .idCuenta = ObtieneCuentaAgente(bd, CuentasEjercicio, ejercicio.idEjercicio, objagente)
                    .Haber = Math.Round(TotalLiquidar_TMP, 2, MidpointRounding.AwayFromZero)
                    .Debe = 0
                    .Concepto = "LIQ SEG GENERALES " & objagente.Nombre
                    .idConcepto = ConceptosContables.First(Function(X) X.Codigo = "013").idConcepto
                End With
                asiento.apuntes.Add(lineaapunte)

                '''''''''' Cuenta RETENCIONES
                If objagente.IRPF > 0 Then
                    ' Added only when the agent's IRPF is above zero. A null IRPF makes the
                    ' condition false, matching the zero withholding computed above.
                    Dim lineaapunteIRPF As New apuntes
                    With lineaapunteIRPF
                        .asientos = asiento
                        .idCuenta = CuentasEjercicio.First(Function(x) x.NumeroCuenta = "47500000").idCuenta
                        .Haber = IRPF_TMP
                        .Debe = 0
                        .Concepto = "LIQ SEG GENERALES " & objagente.Nombre
                        .idConcepto = ConceptosContables.First(Function(X) X.Codigo = "014").idConcepto
                    End With
                    asiento.apuntes.Add(lineaapunteIRPF)
                End If

                '''''''''' Cuenta SERVICIOS PROFESIONALES
                Dim lineaapunteAgente As New apuntes
                With lineaapunteAgente
                    .asientos = asiento
                    ' The debit account depends on whether the agent has IRPF.
                    Dim tipocuenta As String = If(objagente.IRPF > 0, "62300001", "62300002")
                    .idCuenta = CuentasEjercicio.First(Function(x) x.NumeroCuenta = tipocuenta).idCuenta
                    .Debe = Math.Round(BaseImponible_TMP + ImporteIVA_TMP, 2, MidpointRounding.AwayFromZero)
                    .Haber = 0
                    .Concepto = "LIQ SEG GENERALES " & objagente.Nombre
                    .idConcepto = ConceptosContables.First(Function(X) X.Codigo = "013").idConcepto
                End With
                asiento.apuntes.Add(lineaapunteAgente)

                '''''''''' Cuenta Agente 410000XXXX
                Dim lineaapunteHOSP As New apuntes
                With lineaapunteHOSP
                    .asientos = asiento
                    .idCuenta = ObtieneCuentaAgente(bd, CuentasEjercicio, ejercicio.idEjercicio, objagente)
                    .Debe = Math.Round(TotalLiquidar_TMP, 2, MidpointRounding.AwayFromZero)
                    .Haber = 0
                    .Concepto = "LIQ SEG GENERALES " & objagente.Nombre
                    .idConcepto = ConceptosContables.First(Function(X) X.Codigo = "028").idConcepto
                End With
                asiento.apuntes.Add(lineaapunteHOSP)

                '''''''''' Cuenta Bancaria
                Dim lineaCaja As New apuntes
                With lineaCaja
                    .asientos = asiento
                    .idCuenta = CuentasEjercicio.First(Function(x) x.NumeroCuenta = "57200001").idCuenta
                    .Haber = Math.Round(TotalLiquidar_TMP, 2, MidpointRounding.AwayFromZero)
                    .Debe = 0
                    .Concepto = "LIQ SEG GENERALES " & objagente.Nombre
                    .idConcepto = ConceptosContables.First(Function(X) X.Codigo = "028").idConcepto
                End With
                asiento.apuntes.Add(lineaCaja)

                ' The entry amount is the sum of its debits, which is 386.00 for the worked case
                ' above.
                asiento.Importe = Math.Round(asiento.apuntes.Sum(Function(x) x.Debe), 2, MidpointRounding.AwayFromZero)

                ' Saved here so that idAsiento holds its stored value when it is copied into the
                ' invoice below.
                bd.SaveChanges()

                Dim FacturaGenerada As New liquidacionesagentes
                bd.liquidacionesagentes.AddObject(FacturaGenerada)

                With FacturaGenerada
                    .idTipoLiquidacion = idTipoLiquidacion
                    .idAgente = objagente.idAgente
                    .Fecha = FechaFactura
                    .ReferenciaHP = "*NUEVO*"
                    .NumeroGeneracion = nfactura.ValorNumerico1
                    .BrutoComisiones = ImporteTotal
                    .BaseImponible = BaseImponible_TMP
                    .IVA = ImporteIVA_TMP
                    .PorcentajeIRPF = objagente.IRPF
                    .IRPF = IRPF_TMP
                    ' The VAT percentage is recorded only when VAT was actually charged.
                    If ImporteIVA_TMP <> 0 Then .PorcentajeIVA = parametroPorcentajeIVA_TMP
                    .Importe = TotalLiquidar_TMP
                    .idAsiento = asiento.idAsiento
                    .FechaFactura = FechaFactura
                    .RazonSocial = objagente.Nombre
                    .CIF = objagente.CIF
                    ' A zero-VAT invoice goes to series 02, and an invoice with VAT goes to series
                    ' 01.
                    .idSerieFactura = If(ImporteIVA_TMP = 0, idseriefacturagrupo, idseriefacturabase)
                End With

                ' The invoice number is set after all fields are filled. It also becomes the SEPA
                ' payment reference.
                FacturaGenerada.NumeroFactura = FacturaGenerada.ObtieneNumeroFactura
                '''''''''''''''''''''''''' PREPARAR PAGO
                Dim cp As New PagoAgente
                With cp
                    .Agente = objagente

                    .Liquidacion = FacturaGenerada
                    .Importe = Math.Round(TotalLiquidar_TMP, 2, MidpointRounding.AwayFromZero)
                    .CodigoPago = FacturaGenerada.NumeroFactura
                End With
                PagosAgentes.Add(cp)
                '''''''''''''''''''''''''''''''''''''''''''''''Preparar Recibos liquidados
                For Each ctr In k
                    ' One link row per selected receipt. A commission return also gets its
                    ' regularization id, and its regularizacionespagosagentes row is pointed at
                    ' this invoice.
                    Dim lrc As New liquidacionesagenterecibos
                    With lrc
                        .idRecibo = ctr.idRecibo
                        .Importe = ctr.ImporteALiquidarAgente
                        If ctr.EsRetornoComision_TMP Then .idRegularizacion = ctr.idRegularizacion_TMP
                    End With
                    FacturaGenerada.liquidacionesagenterecibos.Add(lrc)
                    If ctr.EsRetornoComision_TMP Then
                        Dim rcp = bd.regularizacionespagosagentes.First(Function(x) x.idRegularizacion = ctr.idRegularizacion_TMP)
                        rcp.liquidacionesagentes = FacturaGenerada
                    End If
                Next

                ' Saves the invoice and its receipt links, so idLiquidacionAgente has its stored
                ' value for the Excel file name below.
                bd.SaveChanges()

                ''''''''''''''''''''''''''''''''''''''' ENVIAR EMAIL LIQUIDACIÓN AL AGENTE
                Dim emailagente As String = objagente.Email
                Dim ASunto As String = "Liquidaciones Seg. Generales (" & Now.Date.ToString("dd-MM-yyyy") & ")"
                Dim Cuerpo As String = "Distinguidos Sres., Adjunto le remitimos listado de recibos liquidados y descontados, si procede, así como la factura correspondiente. La transferencia asciende a " & TotalLiquidar_TMP.ToString("c2") & "."
                ' When the agent's address list is not valid, the mail goes to the current user's
                ' address instead. The subject then names the agent as lacking an email.
                If Not emailagente.EsListaEmailsValida Then
                    emailagente = EmailMaestro
                    ASunto &= " (Agente " & objagente.Nombre & " sin correo)"
                End If
                Dim Agentes_CorrespondenciaTMP = bdGestionSeltefen.CombinacionCorrespondencia.Utilidades.ObtieneCCFacturaAG(FacturaGenerada, False)
                Dim bBaseLiquidacionTMP As Byte() = Nothing
                ' SinAcreditacion agents, whose invoices carry VAT, use the FACTURACIVA template.
                ' All other agents use FACTURASIVA.
                If objagente.SinAcreditacion Then
                    bBaseLiquidacionTMP = fBaseLiquidacionGrupo
                Else
                    bBaseLiquidacionTMP = fBaseLiquidacion
                End If

                ' The PDF invoice and the sorted receipt listing are zipped into one file, stored
                ' as a ficheros row.
                Dim FacturaLiquidada As Byte() = Informes.GeneraPDF(bBaseLiquidacionTMP, Agentes_CorrespondenciaTMP).ToArray
                Dim DL As List(Of vf_recibosextendidos) = k.ToList

                Dim le = (From q In DL Select q.NumeroRecibo, q.TipoRecibo, q.NumeroPoliza, Compañia = q.Compania, q.Ramo, q.Tomador, q.PrimaNeta, q.PrimaNetaBonificada, ComisiónAgente = q.ImporteALiquidarAgente, Tipo = q.TipoLiquidacionAgente, q.FechaEfecto, q.SubAgente Order By Compañia, Ramo, NumeroPoliza).ToList
                Dim ListadoExcel = tsWPF.Utilidades.Varias.IEnumerableAExcel(le)
                Dim adjuntos As New Dictionary(Of String, Byte())
                adjuntos.Add("Factura " & FacturaGenerada.NumeroFactura & ".pdf", FacturaLiquidada)
                adjuntos.Add("Liquidacion " & FacturaGenerada.idLiquidacionAgente & ".xlsx", ListadoExcel)
                Dim adjcomp As Byte() = tsZIP.zip.ComprimirArchivos(adjuntos)
                Dim fich As New ficheros With {.idTipo = idTipoFichero_AdjuntoCorreo, .NombreFichero = "Liquidación Agente -" & Now.ToString("yyyyMMdd") & "-" & objagente.Codigo & ".zip", .Descripcion = "Liquidación Agente. " & objagente.Codigo}
                fich.Fecha = bdGestionSeltefen.Utilidades.AhoraMysql(bd)
                fich.Fichero = adjcomp
                bd.ficheros.AddObject(fich)
                ' Saved so that fich.idFichero exists before the mail record references it. The
                ' value returned for the mail is kept on the invoice.
                bd.SaveChanges()
                FacturaGenerada.IdCorreo = correos.GeneraRegistroCorreo(bd, ASunto, Cuerpo, CorreoContabilidad, emailagente, "", "copia.liquidaciones@empresa.example", fich.idFichero, False, "", EmailMaestro)

                Dim ce As New CorreoEnviado
                With ce
                    ' Splits the agent's rows by the return flag, so the summary shows liquidated
                    ' receipts and commission returns with separate counts and sums.
                    Dim Liquidados = DL.Where(Function(x) Not x.EsRetornoComision_TMP)
                    Dim Retornos = DL.Where(Function(x) x.EsRetornoComision_TMP)
                    .Agente = objagente.Nombre
                    .EmailDestino = emailagente
                    .NumeroLiquidados = Liquidados.Count
                    .NumeroRetornosComision = Retornos.Count
                    .ComisionAgenteLiquidados = Math.Round(Liquidados.Sum(Function(y) y.ImporteALiquidarAgente), 2, MidpointRounding.AwayFromZero)
                    .RetornoComision = Math.Round(Retornos.Sum(Function(y) y.ImporteALiquidarAgente), 2, MidpointRounding.AwayFromZero)

                    .TotalLiquidadoAlAgente = BaseImponible_TMP
                    .ImporteIRPF = IRPF_TMP
                    .ImporteIVA = ImporteIVA_TMP
                    .TotalTransferidoAlAgente = Math.Round(TotalLiquidar_TMP, 2, MidpointRounding.AwayFromZero)
                End With
                correosenviados.Add(ce)
                bd.SaveChanges()
            Next

            DXSplashScreen.SetState("Generando correo resumen ...")

            ' Builds a workbook with one row per agent. It is sent only to the current user.
            Dim MSExcel As Byte() = tsWPF.Utilidades.Varias.IEnumerableAExcel(correosenviados)
            Dim fMSExcel As New ficheros With {.idTipo = idTipoFichero_AdjuntoCorreo, .NombreFichero = "ListadoLiquidacionesAgentes.xlsx", .Descripcion = "Listado LiquidacionesAgentes", .Fecha = bdGestionSeltefen.Utilidades.AhoraMysql(bd), .Fichero = MSExcel}
            bd.ficheros.AddObject(fMSExcel)
            bd.SaveChanges()
            Dim TituloCorreoLiq As String = ("Listado de liquidaciones Seg. Generales a agentes " & Now.ToShortDateString)
            correos.GeneraRegistroCorreo(bd, TituloCorreoLiq, TituloCorreoLiq, CorreoContabilidad, EmailMaestro, "", "", fMSExcel.idFichero, False, EmailMaestro, "")

            ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''' PREPARA EL FICHERO SEPA
            DXSplashScreen.SetState("Creando Fichero SEPA " & datostransferencia.NombreFichero)
            ' Any existing file at the chosen path is deleted first. The generated file is then
            ' read back and stored in the database.
            If IO.File.Exists(datostransferencia.NombreFichero) Then IO.File.Delete(datostransferencia.NombreFichero)
            GeneraCuaderno3414(PagosAgentes, datostransferencia.NombreFichero, datostransferencia.Fecha)
            Dim tfsepa = bd.enumeraciones.First(Function(X) X.Codigo = "TIPFIC.SEPA3414").idEnumeracion
            Dim nomficherosepa As String = "Transferencia-" & Now.ToString("yyyyMMdd") & ".xml"
            Dim ficherosepa As New ficheros With {.idTipo = tfsepa, .NombreFichero = nomficherosepa, .Descripcion = "Transferencia SEPA Agentes 34.14", .Fecha = FechaFactura, .Fichero = IO.File.ReadAllBytes(datostransferencia.NombreFichero)}
            bd.ficheros.AddObject(ficherosepa)
            ' Every invoice of this run is linked to the same SEPA file record.
            For Each p In PagosAgentes
                p.Liquidacion.ficheros = ficherosepa
            Next
            bd.SaveChanges()

            ' Stamps the current time on registrosactualizados rows of this generation number
            ' whose FechaCreacion is still empty.
            bd.ExecuteStoreCommand("UPDATE registrosactualizados  SET FechaCreacion=Now() where FechaCreacion Is null and NumeroGeneracion={0};", nfactura.ValorNumerico1)

            If DXSplashScreen.IsActive Then DXSplashScreen.Close()
            DXMessageBox.Show("Liquidación a Agentes realizada correctamente", "Atención")
            ' Reloads in the foreground, so liquidated receipts that are no longer pending drop
            ' out of the grid.
            Me.ObtieneRecibosAsync(bd, False)
        Catch ex As Exception
            ' Logs the error through ErrorNoControladoAp and then shows it. Whatever was already
            ' saved for earlier agents remains.
            If DXSplashScreen.IsActive Then DXSplashScreen.Close()
            ErrorNoControladoAp(Me, ex)
            DXMessageBox.Show(ex.Message, "Error")
            Exit Sub
        End Try
    End Sub

    ''' <summary>
    ''' Looks for the agent's account in three places, in order: the cached list, then the database
    ''' for this fiscal year, then a newly created account. A created account is added to the cache
    ''' so that repeated calls for the same agent reuse it.
    ''' </summary>
    Private Function ObtieneCuentaAgente(bd As gestionseltefenEntities, ByRef ctas As List(Of cuentas), idejercicio As Integer, agente As bdGestionSeltefen.agentes) As Integer
        Dim c = ctas.FirstOrDefault(Function(x) x.NumeroCuenta = agente.CuentaContableC)
        If c Is Nothing Then
            c = bd.cuentas.FirstOrDefault(Function(x) x.NumeroCuenta = agente.CuentaContableC And x.idEjercicio = idejercicio)
            If c Is Nothing Then
                c = cuentas.CreaCuenta(bd, idejercicio, agente.CuentaContableC, agente.Nombre, "AGENTE")
                ctas.Add(c)
            End If
        End If
        Return c.idCuenta
    End Function

    Private Sub GeneraCuaderno3414(ByVal Pagos As List(Of PagoAgente), ByVal FicheroXML As String, Fecha As Date)
        Try
            ' The ordering IBAN comes from DATEMP.IBANR. For a Spanish IBAN, the four characters
            ' after ES and the two check digits are the bank code, which is used to find the BIC.
            Dim IBANORDENANTE As String = bd.enumeraciones.First(Function(x) x.Codigo = "DATEMP.IBANR").ValorAlfabetico1
            Dim bancoordenante As bancos = Nothing

            If IBANORDENANTE.Substring(0, 2) = "ES" Then
                bancoordenante = bd.bancos.FirstOrDefault(Function(x) x.Codigo = IBANORDENANTE.Substring(4, 4))

            End If

            Dim ordenante As New tsl5.SEPA3414.Ordenante

            ordenante.IBAN = IBANORDENANTE
            ' The BIC is set only when that bank code matches a row in bancos.
            If bancoordenante IsNot Nothing Then ordenante.BIC = bancoordenante.BIC
            ordenante.CIF = bd.enumeraciones.First(Function(x) x.Codigo = "DATEMP.CIF").ValorAlfabeticoLargo
            ordenante.DOMICILIO = bd.enumeraciones.First(Function(x) x.Codigo = "DATEMP.DOMICILIO").ValorAlfabeticoLargo
            ordenante.CPO = bd.enumeraciones.First(Function(x) x.Codigo = "DATEMP.CPO").ValorAlfabeticoLargo
            ordenante.NUMERO = ""
            ordenante.CIUDAD = bd.enumeraciones.First(Function(x) x.Codigo = "DATEMP.POBLACION").ValorAlfabeticoLargo
            ordenante.PAIS = "ES"
            ordenante.NOMBRE = "SELTEFEN"
            ordenante.ENELMISMODIA = True

            Dim listabeneficiarios As New List(Of tsl5.SEPA3414.Beneficiario)
            Dim TodosAgentes As List(Of bdGestionSeltefen.agentes) = bd.agentes.ToList
            For Each pag In Pagos
                ' Beneficiary data is read from a fresh query of agentes by code. An agent missing
                ' from it makes First throw, and the whole file is abandoned.
                Dim agt As bdGestionSeltefen.agentes = TodosAgentes.First(Function(x) x.Codigo = pag.Agente.Codigo)
                Dim beneficiario As New tsl5.SEPA3414.Beneficiario
                beneficiario.BIC = ""
                beneficiario.CIF = agt.CIF
                beneficiario.NOMBRE = agt.Nombre
                beneficiario.IBAN = agt.IBAN
                beneficiario.ImporteTransferencia = pag.Importe
                beneficiario.IdentificacionPago = pag.CodigoPago
                beneficiario.Proposito = ""
                listabeneficiarios.Add(beneficiario)
            Next

            Dim FechaAhora As Date = tsl5.bbdd.AhoraMysql(bd)
            ' The date chosen in the transfer dialog is passed as both date arguments. Any failure
            ' is rethrown with the same message so that the save handler reports it.
            tsl5.SEPA3414.Utilidades.GeneraXML(ordenante, listabeneficiarios, FicheroXML, Fecha, Fecha)
        Catch ex As Exception
            Throw New Exception(ex.Message, ex)
        End Try
    End Sub
End Class
