' Lists company settlement payments, either unpaid only or all, in a DevExpress grid, and opens
' one payment's detail screen on drill-down. Its single action processes the selected payments in
' one batch: it validates them, posts one accounting entry and stamps them paid. It then stores a
' spreadsheet and queues an email for each company, and stores a summary spreadsheet and email.
' For companies not settled by compensation it also writes a SEPA credit-transfer XML and an
' authorisation PDF. Data reaches the grid through ObtieneLiquidacionesCompaniasAsync and
' ObtienePagosLiquidacionesCompanias. EjecutarAccion reads the grid selection into GeneraPago,
' which calls GeneraCuaderno3414 for the XML. The field bd is shared by listing, permissions and
' GeneraPago's Me.bd calls, while GeneraPago posts through its own short-lived context.
Imports bdGestionSeltefen
Imports System.Data.Objects.SqlClient
Imports System.Linq.Dynamic
Imports System.Data.Objects
Imports System.Data.Entity
Imports DevExpress.Xpf.Grid
Imports tsWPF
Imports PKICOAS
Imports DevExpress.Xpf.Core
Imports DevExpress.XtraPrinting
Imports DevExpress.Xpf.Editors.Settings
Imports DevExpress.Xpf.Bars
Imports System.IO
Imports tsl5.Extensiones

''' <summary>
''' Screen hosted by the tsWPF application container; the base tsUserControl calls the overrides
''' below to load data, set permissions and run actions.
''' </summary>
Public Class ucPagosLiquidacionesCias
    Inherits tsWPF.tsUserControl

    ''' <summary>
    ''' Form-level context created by ObtieneBD. Searching, permissions and GeneraCuaderno3414 use
    ''' it, and so do GeneraPago's explicit Me.bd calls for the server clock, enumerations,
    ''' templates and email records.
    ''' </summary>
    Dim bd As gestionseltefenEntities

    Public Overrides ReadOnly Property idRegistroAplicacionActual As String
        Get
            Return "PagosLiquidacionesCompanias"
        End Get
    End Property

    Public Overrides ReadOnly Property DescripcionRegistro As String
        Get
            Return "Pagos de Liquidaciones a Compañias"
        End Get
    End Property
    ''' <summary>
    ''' Table name handed to the base control; it matches the entity set that
    ''' ObtienePagosLiquidacionesCompanias queries.
    ''' </summary>
    Public Overrides ReadOnly Property NombreTablaBase As String
        Get
            Return "pagosliquidacionescias"
        End Get
    End Property

    ''' <summary>
    ''' Empty override, so nothing besides the main list is loaded when the base control asks for
    ''' secondary contexts.
    ''' </summary>
    Public Overrides Sub EstableceDataContextSecundarios(Optional Background As Boolean = False)

    End Sub

    ''' <summary>
    ''' Establece el título que mostrará la aplicación fuera de los tabs si procede, se usará inmediatamente después de entrar el la aplicación o cambiar de registro
    ''' </summary>
    ''' <remarks></remarks>
    Public Overrides Sub EstableceTitulo()
        docpanel.Caption = "Pagos de Liquidaciones a Compañías"
    End Sub


    ''' <summary>
    ''' Builds the grid columns from the properties of pagosliquidacionescias, then registers gc as
    ''' the selection grid so gc.ElementosSeleccionados returns the ticked rows GeneraPago works on.
    ''' It also switches the container into selection mode and shows its save button.
    ''' </summary>
    Public Overrides Sub Cargado()
        Dim t = GetType(pagosliquidacionescias)
        AgregaTodosCampos(Me.gc, t, False, True)
        Me.HabilitarRefresco = True
        Me.GridSeleccion = gc
        ContenedorAplicacion.btSeleccionar.IsChecked = True
        ContenedorAplicacion.btGuardar.IsVisible = True
    End Sub

    ''' <summary>
    ''' Reloads the list only when Background or Refrescar is set; otherwise the grid keeps what it
    ''' has. It always returns Seleccionando, so the screen stays in selection mode whatever the
    ''' flags are.
    ''' </summary>
    Public Overrides Function EstableceDCPrincipal(Optional Background As Boolean = False, Optional FuerzaNuevo As Boolean = False, Optional Refrescar As Boolean = False) As tsWPF.Comun.EstadosAplicacion

        If Background Or Refrescar Then
            ' This async Sub is not awaited, so the method carries on at once and the grid fills
            ' when the query completes.
            Me.ObtieneLiquidacionesCompaniasAsync(Background)
        End If

        ' Fills the action combo only the first time; later calls leave the user's chosen action
        ' untouched.
        If ContenedorAplicacion.cbAcciones.ItemsSource Is Nothing Then
            Dim Acciones As New List(Of tsWPF.Accion)
            ' Action id 1 is the value EjecutarAccion maps to GeneraPago.
            Acciones.Add(New tsWPF.Accion With {.idAccion = 1, .Descripcion = "PAGA LIQUIDACIONES,GENERA FICHERO SEPA Y EMAILS A CIAS."})
            ContenedorAplicacion.cbAcciones.ItemsSource() = Acciones
            ' Preselects the only action, so the user can run it without opening the combo.
            ContenedorAplicacion.beAcciones.EditValue = Acciones.First.idAccion
        End If

        Return tsWPF.Comun.EstadosAplicacion.Seleccionando
    End Function

    ''' <summary>
    ''' Replaces the form-level context on each call, and returns the same instance the other
    ''' members of this class then use.
    ''' </summary>
    Public Overrides Function ObtieneBD() As Object
        bd = gestionseltefenEntities.NuevoContexto(False, False, True, Nothing, True, Nothing)
        Return bd
    End Function

    ''' <summary>
    ''' Reads the user's rights for "AP.CONTABILIDAD", then forces new and modify off whatever is
    ''' stored. The grid rows therefore cannot be edited or added here; changes happen only through
    ''' the action.
    ''' </summary>
    Public Overrides Function ObtienePermisos() As tsWPF.Permisos
        Dim P = bdGestionSeltefen.Utilidades.ObtienePermisos(Me.bd, "AP.CONTABILIDAD", dsc.idUsuario)
        P.Nuevos = False
        P.Modificar = False
        Return P
    End Function


    Public Function ObtienePagosLiquidacionesCompanias(TextoBusqueda As String, Todos As Boolean) As List(Of pagosliquidacionescias)

        Dim PagosLiquidacionesCompanias As IQueryable(Of pagosliquidacionescias)
        Dim Reintento As Integer = 0

        Do

            Try

                ' One-element parameter array left as Nothing, passed as the value list for the
                ' dynamic Where expression.
                Dim Valores(0) As Object
                If TextoBusqueda <> "" Then
                    Dim Expresion As String
                    Dim Campos() As String = {"companias.Codigo",
                                              "companias.Nombre"}

                    Expresion = tsWPF.Utilidades.Varias.GeneraExpresionBusqueda(TextoBusqueda, Nothing, Campos, Nothing, Nothing, "and")
                    PagosLiquidacionesCompanias = bd.pagosliquidacionescias.Where(Expresion, Valores)
                Else
                    PagosLiquidacionesCompanias = bd.pagosliquidacionescias
                End If

                If Not Todos Then
                    PagosLiquidacionesCompanias = PagosLiquidacionesCompanias.Where(Function(x) x.FechaPago Is Nothing)
                End If

            Catch ex As Exception
                ' A failure while building the query retries up to three times; the fourth failure
                ' is rethrown to the caller.
                Reintento += 1
                If Reintento > 3 Then
                    Throw
                Else
                    Continue Do
                End If

            End Try

            Exit Do
        Loop

        ' Runs the query here and eager-loads each payment's company, so company fields are
        ' already filled when the list is bound on the UI thread.
        Return PagosLiquidacionesCompanias.Include(Function(x) x.companias).ToList

    End Function


    Private Sub BtBuscar_Click(sender As Object, e As Windows.RoutedEventArgs)
        ' The search button loads in the foreground, behind the splash screen, with the grid
        ' refreshed directly.
        ObtieneLiquidacionesCompaniasAsync(False)
    End Sub

    ''' <summary>
    ''' Pago comes from the grid's current row, not from the clicked cell. A default link opens the
    ''' payment's detail screen whatever the column. An explicit link does so only for the idpago
    ''' column, matched case-insensitively through ToLower.
    ''' </summary>
    Private Sub ucPagosLiquidacionesCias_Enlazar(Celda As DevExpress.Xpf.Grid.EditGridCellData, Defecto As Boolean) Handles Me.Enlazar
        Dim Pago As pagosliquidacionescias = gc.CurrentItem
        If Defecto Then
            Dim idPago As Integer = Pago.idPago
            AbrirAp(New ucPagoLiquidacionesCia(idPago), OtrosParametros)
        Else
            Select Case Celda.Column.FieldName.ToLower
                Case "idpago"
                    Dim idPago As Integer = Pago.idPago
                    AbrirAp(New ucPagoLiquidacionesCia(idPago), OtrosParametros)
            End Select
        End If
    End Sub


    ''' <summary>
    ''' Dispatches action ids from the container's combo; id 1 is the only one registered and runs
    ''' GeneraPago.
    ''' </summary>
    Private Sub ucPagosLiquidacionesCias_EjecutarAccion(sender As Object, e As DevExpress.Xpf.Bars.ItemClickEventArgs, idAccion As Integer) Handles Me.EjecutarAccion
        Dim Pagos As List(Of pagosliquidacionescias) = DataContext

        Select Case idAccion
            Case 1 : GeneraPago()
        End Select
    End Sub

    ''' <summary>
    ''' Checks every step before any write: a selection exists, IBANs are valid, amounts are
    ''' positive, nothing is already paid, and an open fiscal year exists. It then bumps the
    ''' generation counter, posts one balanced entry, and for each company stores a spreadsheet and
    ''' queues an email. Last it stores the summary and, for transfers, produces the SEPA XML and
    ''' PDF. TSException failures show only their message; anything else is also logged.
    ''' </summary>
    Private Sub GeneraPago()

        Try

            ' Only the ids of the selected rows are used afterwards, so all work is done on fresh
            ' entities from the context opened below.
            Dim PagosSeleccionados As List(Of pagosliquidacionescias) = gc.ElementosSeleccionados.Cast(Of pagosliquidacionescias).ToList
            Dim Continuar As Boolean

            If PagosSeleccionados.Count = 0 Then
                DXMessageBox.Show("No se ha seleccionado ningún pago pendiente", "Atención")
                Exit Sub
            End If


            ' This Using variable shadows the field bd inside the block; code that needs the
            ' form-level context writes Me.bd.
            Using bd = gestionseltefenEntities.NuevoContexto(False, False, True, Nothing, True, Nothing)

                Dim idPagos As List(Of Integer) = (From p In PagosSeleccionados
                                              Select p.idPago).ToList

                ' Re-reads the selected payments from the new context, so the checks below see
                ' current database values rather than the grid's copies.
                Dim GrupoPagos = (From p In bd.pagosliquidacionescias
                                  Where idPagos.Contains(p.idPago)).ToList

                For Each Pago In GrupoPagos
                    ' Only companies paid by transfer need a valid settlement IBAN. The first
                    ' company that fails aborts the whole batch before anything is saved.
                    If Pago.companias.FormaLiquidacion = companias.FormaLiquidacionEnum.Transferencia And Not tsl5.Bancos.Genericas.IBANCorrecto(Pago.companias.IBANLiquidacion) Then
                        Throw New Exception($"La compañía {Pago.companias.Nombre} no tiene un IBAN Válido")
                    End If
                Next

                ' One zero or negative amount rejects the whole selection, not just that payment.
                If GrupoPagos.Any(Function(x) x.ImportePago <= 0) Then
                    Throw New TSException("Existen compañias con importe de pago menor o igual a 0", "ERROR_COMUN.PAGOS_INCORRECTOS", Nothing)
                End If

                ' Rejects the batch if any row was paid since the list was loaded, for instance by
                ' another session.
                If GrupoPagos.Any(Function(x) x.FechaPago IsNot Nothing) Then
                    Throw New TSException("Ha seleccionado pagos ya marcados como realizados", "ERROR_COMUN.PAGOS_YA_REALIZADOS", Nothing)
                End If

                ' Takes the database server's clock through the form-level context and keeps only
                ' the date. That date is both the entry date and the key for choosing the fiscal
                ' year.
                Dim Fecha = tsl5.bbdd.AhoraMysql(Me.bd).Date
                ' Takes the first fiscal year whose range contains the date and that has no
                ' closing date.
                Dim Ejercicio = bd.ejercicioscontables.FirstOrDefault(Function(x) x.FechaInicio <= Fecha And x.FechaFin >= Fecha And x.FechaCierre Is Nothing)

                If Ejercicio Is Nothing Then
                    Throw New TSException($"No existe ningún ejercicio contable abierto para la fecha {Fecha.ToString}", "ERROR_COMUN.EJERCICIO_NO_ABIERTO", Nothing)
                End If

                ' Codes of companies settled by compensation. Every other payment is handled as a
                ' transfer below, whatever other settlement form its company has.
                Dim Compañías = (From c In bd.companias
                                Where c.FormaLiquidacion = companias.FormaLiquidacionEnum.Compensacion Select c.Codigo).ToList

                Dim PagosTransferencia = (From p In GrupoPagos
                                          Where Not Compañías.Contains(p.companias.Codigo)).ToList

                Continuar = True
                Dim dxTransferencia As dxwDatosTransferenciaSEPA = Nothing

                ' The SEPA dialog appears only when transfers exist. Cancelling it makes Continuar
                ' False, and the block ends with nothing written beyond the checks.
                If PagosTransferencia.Count > 0 Then
                    dxTransferencia = New dxwDatosTransferenciaSEPA
                    Continuar = dxTransferencia.ShowDialog

                End If

                If Continuar Then
                    If Not DXSplashScreen.IsActive Then DXSplashScreen.Show(Of SplashScreenJalberen)()
                    DXSplashScreen.SetState("Generando pago de liquidaciones a Compañías ...")

                    ' The fiscal year's accounts, limited to the "4190" prefix and the fixed
                    ' counterpart account. Each company needs an account named prefix plus its
                    ' code, for example code 012 needs "4190012", or First throws and aborts the
                    ' batch.
                    Dim Cuentas As List(Of cuentas) = (From c In Ejercicio.cuentas
                                                       Where c.NumeroCuenta.StartsWith("4190") Or
                                                     c.NumeroCuenta = "57200004").ToList

                    Dim ConceptosApuntes = bd.conceptosapuntes.ToList

                    ' Full server timestamp, used as the generation time in the PDF group and as
                    ' the date of the SEPA file record.
                    Dim Ahora As DateTime = tsl5.bbdd.AhoraMysql(Me.bd)

                    Dim idConceptoDebe As Integer = (
                        From x In bd.enumeraciones
                        Where x.Codigo = "TIPLIQ.LIQUIDACION"
                        Select x
                        ).First.idEnumeracion

                    Dim idConceptoHaber As Integer = (
                        From x In bd.enumeraciones
                        Where x.Codigo = "TIPLIQ.DESCOBRO"
                        Select x
                        ).First.idEnumeracion

                    ' Generation counter. It is incremented and saved at once, so its new value is
                    ' committed before the entry is built. That value becomes the PDF group's
                    ' NumeroGeneracion and the key of the final registrosactualizados update.
                    Dim enNúmeroAsientoAPT = (
                        From x In bd.enumeraciones
                        Where x.Codigo = "CONT.NUMGEN"
                        Select x
                        ).First

                    enNúmeroAsientoAPT.ValorNumerico1 += 1
                    bd.SaveChanges()

                    ' One entry covers the whole batch. It is dated with the server date and the
                    ' fiscal year found above, while FechaIntroduccion uses the local clock.
                    Dim Asiento As New asientos

                    bd.asientos.AddObject(Asiento)

                    With Asiento
                        .Fecha = Fecha
                        .idEjercicio = Ejercicio.idEjercicio
                        .Tipo = tiposasientos.Normal
                        .FechaIntroduccion = Now
                        .idUsuario = dsc.idUsuario
                    End With

                    ' Every selected payment, transfer or compensation, gets a debit on its
                    ' company account, rounded to two decimals away from zero (10.125 becomes
                    ' 10.13). FechaPago is stamped with the local time, which removes the payment
                    ' from the unpaid list.
                    For Each Pago In GrupoPagos

                        Dim Cta As Double = Pago.ImportePago
                        Dim nApunte As New apuntes

                        With nApunte
                            .asientos = Asiento
                            .idCuenta = Cuentas.First(Function(x) x.NumeroCuenta = $"4190{Pago.companias.Codigo}").idCuenta
                            .Haber = 0
                            .Debe = Math.Round(Cta, 2, MidpointRounding.AwayFromZero)
                            .Concepto = Pago.companias.Nombre
                        End With

                        Asiento.apuntes.Add(nApunte)

                        Pago.FechaPago = Now

                    Next

                    ' Compensation payments also get an equal credit on the same account, so their
                    ' debit and credit cancel out. They are linked to the entry through the
                    ' navigation property.
                    Dim LiquidacionesDescobro = (From p In GrupoPagos
                                                 Where Compañías.Contains(p.companias.Codigo)
                                         ).ToList

                    For Each Pago In LiquidacionesDescobro

                        Dim Cta As Double = Pago.ImportePago
                        Dim nApunte As New apuntes

                        With nApunte
                            .asientos = Asiento
                            .idCuenta = Cuentas.First(Function(x) x.NumeroCuenta = $"4190{Pago.companias.Codigo}").idCuenta
                            .Haber = Math.Round(Cta, 2, MidpointRounding.AwayFromZero)
                            .Debe = 0
                            .Concepto = $"PTE. CARGO EN CTA. {Pago.companias.Nombre}"
                        End With

                        Asiento.apuntes.Add(nApunte)

                        Pago.asientos = Asiento

                    Next

                    ' The balancing credit equals the debits minus the credits. Example: a 100
                    ' transfer and a 40 compensation give debits of 140 and credits of 40, so this
                    ' line credits 100, the total actually transferred.
                    Dim Contrapartida As New apuntes
                    Dim ncta As String = "57200004"
                    With Contrapartida
                        .asientos = Asiento
                        .idCuenta = Cuentas.First(Function(x) x.NumeroCuenta = ncta).idCuenta
                        .Haber = Math.Round(Asiento.apuntes.Sum(Function(x) x.Debe) - Asiento.apuntes.Sum(Function(x) x.Haber), 2, MidpointRounding.AwayFromZero)
                        .Debe = 0
                        .Concepto = "LIQ. RBOS. CIA. "
                    End With
                    Asiento.apuntes.Add(Contrapartida)

                    ' The entry's amount is the debit total, 140 in the example above.
                    Asiento.Importe = Math.Round(Asiento.apuntes.Sum(Function(x) x.Debe), 2, MidpointRounding.AwayFromZero)
                    ' Saves the entry, its lines and the FechaPago stamps together. After this
                    ' Asiento.idAsiento holds its generated key, which the loop below copies to
                    ' each payment.
                    bd.SaveChanges()

                    ' The current user's email is the copy recipient of each company mail and the
                    ' fallback recipient when a company has no valid address.
                    Dim TxtEmail As String = (From x In bd.usuarios
                                              Where x.idUsuario = dsc.idUsuario
                                              Select x.email).First

                    Dim idTipoFichero As Integer = (From x In bd.enumeraciones
                                Where x.Codigo = "TIPFIC.ADJCOR"
                                Select x.idEnumeracion).First

                    Dim OrigenCorreo As cuentascorreo = (From x In bd.cuentascorreo
                                                         Where x.Codigo = "SEG.GENERALES"
                                                         Select x).First

                    Dim idTipoLiquidacionCia As Integer = (
                        From x In bd.enumeraciones
                        Where x.Codigo = "TIPLIQ.DESCOBRO"
                        Select x.idEnumeracion
                        ).First

                    Dim CorreosEnviados As New List(Of CorreoEnviado)

                    ' The PDF report receives a list holding a single group. The group carries the
                    ' generation number and time, and the loop adds only non-compensation payments
                    ' to it.
                    Dim Pagos As New List(Of GrupoLiquidacionCias)
                    Dim GrupoPagos1 As New GrupoLiquidacionCias
                    GrupoPagos1.Pagos = New List(Of pagosliquidacionescias)
                    Pagos.Add(GrupoPagos1)

                    With GrupoPagos1
                        .NumeroGeneracion = enNúmeroAsientoAPT.ValorNumerico1.Value
                        .FechaGeneracion = Ahora
                    End With

                    Dim ficheroExcelPago As Byte()

                    ' Each company runs in its own Try, so one failure is reported through
                    ' ErrorNoControladoAp and the loop moves on. That company's entry lines and
                    ' FechaPago were already saved above, but it gets no summary row and does not
                    ' appear in the PDF group.
                    For Each PagoCia In GrupoPagos

                        Try

                            PagoCia.idAsiento = Asiento.idAsiento

                            ' Flattens the company's settlements into their receipts. The
                            ' settlement type is the part of the enumeration code after the first
                            ' dot, so "TIPLIQ.DESCOBRO" gives "DESCOBRO".
                            Dim ListaRecibos = (From l In PagoCia.liquidacionescompanias
                                                From lr In l.liquidacionescompaniasrecibos
                                                Select New With {.Recibo = lr.recibos, .TipoLiquidacion = lr.liquidacionescompanias.enumeraciones.Codigo.Split(".")(1)}).ToList

                            ' Rows for the company spreadsheet. LiquidoCia changes sign on
                            ' DESCOBRO rows, so 50 shows as -50 and the sheet subtracts it.
                            Dim ListaFicheroPago = (From lr In ListaRecibos
                                                    Select New With {
                                                    .Numeropoliza = lr.Recibo.polizassg.NumeroPoliza,
                                                    .NumeroRecibo = lr.Recibo.NumeroRecibo,
                                                    .FechaEfecto = lr.Recibo.FechaEfecto,
                                                    .TotalRecibo = lr.Recibo.TotalRecibo,
                                                    .TotalComision = lr.Recibo.TotalComision,
                                                    .LiquidoCia = If(lr.TipoLiquidacion = "DESCOBRO", lr.Recibo.LiquidoCia * -1, lr.Recibo.LiquidoCia),
                                                    .Tiporecibo = lr.Recibo.TipoRecibo,
                                                    .TipoLiquidacion = lr.TipoLiquidacion
                                                    }).ToList
                            ficheroExcelPago = tsWPF.Utilidades.Varias.IEnumerableAExcel(ListaFicheroPago)

                            Dim CodigoCompañía As String = PagoCia.companias.Codigo

                            ' Re-reads the company by code to get its settlement email list.
                            Dim Compañía = (From c In bd.companias
                                           Where c.Codigo = CodigoCompañía).First

                            Dim Destinatarios As String = Compañía.emailLiquidacion

                            Dim Asunto As String = $"Liquidaciones ({Now.Date.ToString("dd-MM-yyyy")})"

                            ' Amounts are formatted as currency under the current culture. A
                            ' positive adjustment is described as included and a negative one as
                            ' deducted, shown by its absolute value (-25 reads as 25 deducted). A
                            ' zero adjustment adds no sentence.
                            Dim Cuerpo As String = $"Distinguidos Sres., Adjunto le remitimos listado de recibos cobrados y descobrados, si procede. La transferencia asciende a {PagoCia.ImportePago.ToString("c2")}."

                            If PagoCia.ImporteRegularizacion <> 0 Then
                                If PagoCia.ImporteRegularizacion > 0 Then
                                    Cuerpo &= $" En este importe está incluidos {PagoCia.ImporteRegularizacion.ToString("c2")} en concepto de {PagoCia.DescripcionRegularizacion}."
                                Else
                                    Cuerpo &= $" En este importe está descontado {Math.Abs(PagoCia.ImporteRegularizacion).ToString("c2")} en concepto de {PagoCia.DescripcionRegularizacion}."
                                End If
                            End If

                            Dim CCs As String = ""
                            CCs = TxtEmail

                            ' With no valid company address the mail goes only to the user, its
                            ' subject is flagged, and the copy is cleared so the user does not
                            ' receive it twice.
                            If Not Destinatarios.EsListaEmailsValida Then
                                Destinatarios = TxtEmail
                                Asunto &= " (Compañía sin correo)"
                                CCs = ""
                            End If

                            'Crear Fichero de Liquidación en GestionBD

                            Dim Fichero As New ficheros With {
                                    .idTipo = idTipoFichero,
                                    .NombreFichero = $"Liquidación-{Now.ToString("yyyyMMdd")}-{CodigoCompañía}.xlsx",
                                    .Descripcion = $"Liquidación Cia. {CodigoCompañía}",
                                    .Fecha = bdGestionSeltefen.Utilidades.AhoraMysql(Me.bd),
                                    .Fichero = ficheroExcelPago
                                }
                            ' The spreadsheet is stored as a file record and saved on the next
                            ' call, which gives it the idFichero that the email record attaches.
                            bd.ficheros.AddObject(Fichero)

                            'Enviar Correo 

                            bd.SaveChanges()

                            ' The email record is written through the form-level context, with the
                            ' file passed by id; the returned id is kept on the payment.
                            PagoCia.idCorreo = correos.GeneraRegistroCorreo(Me.bd, Asunto, Cuerpo, OrigenCorreo, Destinatarios, CCs, "", Fichero.idFichero, False, "", TxtEmail)

                            ' Summary row for this company. Receipts that are not DESCOBRO count
                            ' as collected, and DESCOBRO receipts count as reversed. A receipt
                            ' with no TotalRecibo or TotalComision makes .Value throw, and the
                            ' iteration's Catch then handles it.
                            Dim Correo As New CorreoEnviado With {
                            .Compañía = Compañía.Nombre,
                            .EmailDestino = Destinatarios,
                            .NumeroRecibosCobrados = (From x In ListaFicheroPago
                                                      Where x.TipoLiquidacion <> "DESCOBRO").Count,
                            .ImporteRecibosCobrados = Math.Round((From x In ListaFicheroPago
                                                       Where x.TipoLiquidacion <> "DESCOBRO"
                                                       Select x.TotalRecibo.Value).Sum, 2, MidpointRounding.AwayFromZero),
                                .ImporteComisionCobrados = Math.Round((From x In ListaFicheroPago
                                                          Where x.TipoLiquidacion <> "DESCOBRO"
                                                          Select x.TotalComision.Value).Sum, 2, MidpointRounding.AwayFromZero),
                                .NumeroRecibosDesCobrados = (From x In ListaFicheroPago
                                                              Where x.TipoLiquidacion = "DESCOBRO").Count,
                                .ImporteRecibosDescobrados = Math.Round((From x In ListaFicheroPago
                                                              Where x.TipoLiquidacion = "DESCOBRO"
                                                              Select x.TotalRecibo.Value).Sum, 2, MidpointRounding.AwayFromZero),
                                .ImporteComisionDescobrados = Math.Round((From x In ListaFicheroPago
                                                               Where x.TipoLiquidacion = "DESCOBRO"
                                                               Select x.TotalComision.Value).Sum, 2, MidpointRounding.AwayFromZero),
                                .ImporteRegularizacion = PagoCia.ImporteRegularizacion,
                                .TotalPagadoACompañia = PagoCia.ImportePago
                            }

                            CorreosEnviados.Add(Correo)

                            ' Saves the idAsiento and idCorreo set on this payment.
                            bd.SaveChanges()

                            ' Compensation companies are left out of the PDF group because nothing
                            ' is transferred to them.
                            If Not Compañías.Contains(CodigoCompañía) Then
                                GrupoPagos1.Pagos.Add(PagoCia)
                            End If

                        Catch ex As Exception

                            ErrorNoControladoAp(Me, ex)

                        End Try

                    Next

                    ' The summary spreadsheet holds one row for each company whose iteration got
                    ' as far as adding its row.
                    Dim ficheroExcelEnvio As Byte() = tsWPF.Utilidades.Varias.IEnumerableAExcel(CorreosEnviados)

                    Dim FicheroListadoPago As New ficheros With {
                            .idTipo = idTipoFichero,
                            .NombreFichero = $"ListadoLiquidacionesCias.xlsx",
                            .Descripcion = $"Listado Liquidaciones a CIAS",
                            .Fecha = bdGestionSeltefen.Utilidades.AhoraMysql(Me.bd),
                            .Fichero = ficheroExcelEnvio
                        }
                    bd.ficheros.AddObject(FicheroListadoPago)

                    bd.SaveChanges()

                    Dim Asunto2 = $"Listado de liquidaciones a compañias {Now.ToShortDateString}"

                    ' The summary mail goes to the address stored in CONF.EMAILCONTA, with the
                    ' subject reused as the body and no copy.
                    Dim RemiteCorreoProceso As String = (From x In Me.bd.enumeraciones
                                                  Where x.Codigo = "CONF.EMAILCONTA"
                                                  Select x.ValorAlfabeticoLargo).First

                    correos.GeneraRegistroCorreo(Me.bd, Asunto2, Asunto2, OrigenCorreo, RemiteCorreoProceso, "", "",
                                                 FicheroListadoPago.idFichero, False, "", "")

                    ' Only in this branch does dxTransferencia exist, because the dialog was
                    ' created only when transfers were found.
                    If PagosTransferencia.Count > 0 Then

                        ' Removes any file already at the chosen path, so the bytes read back
                        ' below come only from this run's XML.
                        If File.Exists(dxTransferencia.NombreFichero) Then File.Delete(dxTransferencia.NombreFichero)

                        GeneraCuaderno3414(PagosTransferencia, dxTransferencia.NombreFichero, dxTransferencia.Fecha)

                        Dim idTipoFicheroTransferenciaSEPA As Integer = (From x In bd.enumeraciones
                                                      Where x.Codigo = "TIPFIC.SEPA3414"
                                                      Select x.idEnumeracion).First

                        Dim FicheroTranferenciaSEPA As New ficheros With {
                            .idTipo = idTipoFicheroTransferenciaSEPA,
                            .NombreFichero = $"Transferencia-{Now.ToString("yyyyMMdd")}.xml",
                            .Descripcion = $"Transferencia SEPA 34.14",
                            .Fecha = Ahora,
                            .Fichero = System.IO.File.ReadAllBytes(dxTransferencia.NombreFichero)
                        }
                        bd.ficheros.AddObject(FicheroTranferenciaSEPA)

                        ' Links every transfer payment to the stored SEPA file; the next save
                        ' commits the file and the links together.
                        For Each Pago In PagosTransferencia
                            Pago.ficheros = FicheroTranferenciaSEPA
                        Next

                        bd.SaveChanges()

                        DXSplashScreen.SetState("Generando Pdf Autorización del pago ...")
                        ' Picks a temporary PDF name that does not exist yet, renders the
                        ' "LIQ.CIAS" template over the single group, and opens the file with the
                        ' system's default viewer.
                        Dim ncf As String = tsl5.Utilidades.ObtieneFicheroNoExistente(Comun.RutaTemporal, $"AutorizacionPagosACias-{Now.ToString("yyyy-MM-dd")}", "pdf")

                        Dim idPlantilla As Integer = (From x In Me.bd.plantillas
                                                      Where x.Codigo = "LIQ.CIAS"
                                                      Select x).First.idPlantilla

                        Dim Ficheropdf As Byte() = bdGestionSeltefen.Informes.GeneraPDF(Me.bd, idPlantilla, Pagos).ToArray
                        IO.File.WriteAllBytes(ncf, Ficheropdf)

                        Process.Start(ncf)

                    End If

                    ' Clears the grid so the paid rows are not shown any more;
                    ' RefrescaAplicaciones then refreshes the open screens.
                    gc.ItemsSource = Nothing

                    'En Informatica los pagos que ya están hechos, los pongo como actualizados para que no se posteen de nuevo.

                    bd.ExecuteStoreCommand("UPDATE registrosactualizados  SET FechaCreacion=Now() where FechaCreacion Is null and NumeroGeneracion={0};", enNúmeroAsientoAPT.ValorNumerico1.Value)

                    ' The registrosactualizados update above runs on the local context and keys on
                    ' the generation number reserved at the start of the batch.
                    RefrescaAplicaciones()

                End If

                ' Reached after a cancelled dialog as well as after a completed batch, so the
                ' splash screen closes on both paths.
                If DXSplashScreen.IsActive Then DXSplashScreen.Close()

            End Using

        Catch te As TSException
            ' Check failures raised as TSException show only their message. Other exceptions below
            ' are also passed to ErrorNoControladoAp before being shown.
            If DXSplashScreen.IsActive Then DXSplashScreen.Close()
            DXMessageBox.Show(te.Message, "Error")
        Catch ex As Exception
            If DXSplashScreen.IsActive Then DXSplashScreen.Close()
            ErrorNoControladoAp(Me, ex)
            DXMessageBox.Show(ex.Message, "Error")
        End Try
    End Sub

    ''' <summary>
    ''' Builds the payer from company settings in the form-level context and adds one beneficiary
    ''' per transfer payment, then has the SEPA library write the XML to FicheroXML. Any exception
    ''' is rethrown with the same message and the original as inner exception.
    ''' </summary>
    Private Sub GeneraCuaderno3414(Pagos As List(Of pagosliquidacionescias), FicheroXML As String, Fecha As Date)
        Try

            Dim Ibanes = (
                From x In bd.enumeraciones
                Where x.Codigo = "DATEMP.IBANR"
                Select x
                ).First.ValorAlfabetico1

            Dim bco As bancos = Nothing

            ' The BIC lookup is tried only for Spanish IBANs. Characters five to eight of such an
            ' IBAN are the bank code, so "ESkkBBBB…" searches bancos for "BBBB".
            If Ibanes.Substring(0, 2) = "ES" Then
                bco = (
                    From x In bd.bancos
                    Where x.Codigo = Ibanes.Substring(4, 4)
                    ).FirstOrDefault
            End If

            Dim Ordenante As New tsl5.SEPA3414.Ordenante() With {
                .IBAN = Ibanes
            }

            ' With a non-Spanish IBAN or no matching bank, the payer's BIC stays unset.
            If bco IsNot Nothing Then Ordenante.BIC = bco.BIC

            With Ordenante
                .CIF = (
                    From x In bd.enumeraciones
                    Where x.Codigo = "DATEMP.CIF"
                    Select x
                        ).First.ValorAlfabeticoLargo
                .DOMICILIO = (
                    From x In bd.enumeraciones
                    Where x.Codigo = "DATEMP.DOMICILIO"
                    Select x
                        ).First.ValorAlfabeticoLargo
                .CPO = (
                    From x In bd.enumeraciones
                    Where x.Codigo = "DATEMP.CPO"
                    Select x
                        ).First.ValorAlfabeticoLargo
                .NUMERO = ""
                .CIUDAD = (
                    From x In bd.enumeraciones
                    Where x.Codigo = "DATEMP.POBLACION"
                    Select x
                        ).First.ValorAlfabeticoLargo
                .PAIS = "ES"
                .NOMBRE = "SELTEFEN"
                .ENELMISMODIA = True
            End With

            ' Loads all companies once and matches each payment's company code in memory, instead
            ' of querying once per payment.
            Dim Compañias As List(Of companias) = (
                From x In bd.companias
                Select x
            ).ToList

            Dim Beneficiarios As New List(Of tsl5.SEPA3414.Beneficiario)
            For Each Pago In Pagos
                Dim Compañia As companias = (
                    From x In Compañias
                    Where x.Codigo = Pago.companias.Codigo
                ).First

                Dim Beneficiario As tsl5.SEPA3414.Beneficiario
                Beneficiario = New tsl5.SEPA3414.Beneficiario
                ' Beneficiary BIC is sent empty; only the IBAN identifies the receiving account.
                Beneficiario.BIC = ""
                With Beneficiario
                    .CIF = Compañia.CIF
                    .NOMBRE = Compañia.Nombre
                    .IBAN = Compañia.IBANLiquidacion
                    .ImporteTransferencia = Pago.ImportePago
                    ' Example: payment 57 to company 012 is identified as "PAGO-57-012".
                    .IdentificacionPago = $"PAGO-{Pago.idPago.ToString}-{Compañia.Codigo}"
                    .Proposito = ""
                End With
                Beneficiarios.Add(Beneficiario)
            Next

            Dim Ahora As DateTime = tsl5.bbdd.AhoraMysql(Me.bd)

            ' The execution date chosen in the dialog is passed for both date arguments.
            tsl5.SEPA3414.Utilidades.GeneraXML(Ordenante, Beneficiarios, FicheroXML, Fecha, Fecha)

        Catch ex As Exception

            Throw New Exception(ex.Message, ex)

        End Try

    End Sub

    ''' <summary>
    ''' Reads the search text and checkbox on the UI thread before any work starts, so the worker
    ''' thread never touches controls. The background path disables the container and awaits the
    ''' query on the thread pool. The foreground path runs the query directly behind the splash
    ''' screen. An indeterminate checkbox makes IncluirTodos.Value throw, and the Catch shows that
    ''' message.
    ''' </summary>
    Public Async Sub ObtieneLiquidacionesCompaniasAsync(Background As Boolean)
        Try
            Dim PagosLiquidacionesCompanias As New List(Of pagosliquidacionescias)
            Dim TextoBusqueda As String = teBusqueda.Text.Trim
            Dim IncluirTodos As Boolean? = cbIncluirTodos.IsChecked

            If Background Then
                ContenedorAplicacion.IsEnabled = False
                Await Task.Run(Sub() PagosLiquidacionesCompanias = ObtienePagosLiquidacionesCompanias(TextoBusqueda, IncluirTodos.Value))
            Else
                If Not DXSplashScreen.IsActive Then DXSplashScreen.Show(Of SplashScreenJalberen)()
                DXSplashScreen.SetState("Buscando Pagos de Liquidaciones a Compañías ...")
                PagosLiquidacionesCompanias = ObtienePagosLiquidacionesCompanias(TextoBusqueda, IncluirTodos.Value)
            End If

            ' After the Await this runs back on the UI thread. The grid and DataContext share the
            ' same list.
            gc.ItemsSource = PagosLiquidacionesCompanias
            DataContext = PagosLiquidacionesCompanias

        Catch ex As Exception
            If DXSplashScreen.IsActive Then DXSplashScreen.Close()
            DXMessageBox.Show(ex.Message, "Error")
        Finally
            ' Runs on both paths, so the container is re-enabled and the splash screen closed even
            ' when loading failed.
            ContenedorAplicacion.IsEnabled = True
            If DXSplashScreen.IsActive Then DXSplashScreen.Close()
        End Try
    End Sub

    ''' <summary>
    ''' Row type for the summary spreadsheet: one instance per company whose processing succeeded,
    ''' holding collected and reversed counts and totals plus the amount paid.
    ''' </summary>
    Private Class CorreoEnviado
        Property Compañía As String
        Property EmailDestino As String
        Property NumeroRecibosCobrados As Integer
        Property ImporteRecibosCobrados As Double
        Property ImporteComisionCobrados As Double
        Property NumeroRecibosDesCobrados As Integer
        Property ImporteRecibosDescobrados As Double
        Property ImporteComisionDescobrados As Double
        Property ImporteRegularizacion As Double
        Property TotalPagadoACompañia As Double
    End Class

End Class
