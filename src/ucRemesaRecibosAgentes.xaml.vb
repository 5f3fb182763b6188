' Lists receipts whose payment type is the TIPP.AG enumeration and that have no cancellation date,
' payment date or remittance, and lets the user act on a grid selection. The two actions are
' emailing each agent a spreadsheet of their pending receipts, or remitting the receipts. Data
' comes from the context that ObtieneBD creates, through ObtieneRecibos. ObtieneRecibosAsync runs
' that query either on a worker thread or under a splash screen, then binds the result to the
' grid. EstableceDCPrincipal fills the container's action combo, and the EjecutarAccion handler
' dispatches on idAccion. Remitting writes a remesa, one accounting entry, receipt updates and
' mail records inside a single database transaction, then reloads the list.
Imports System.Windows
Imports DevExpress.Xpf.Core
Imports tsWPF

Public Class ucRemesaRecibosAgentes

    Inherits tsWPF.tsUserControl

    ''' <summary>
    ''' Context created by ObtieneBD; every query, insert and transaction in this control goes
    ''' through it, so all work shares one change tracker.
    ''' </summary>
    Private bd As bdGestionSeltefen.gestionseltefenEntities
    Private Seleccionados As Integer

    Public Overrides ReadOnly Property idRegistroAplicacionActual As String
        Get
            Return "RemesaRecibosAgentes"
        End Get
    End Property

    Public Overrides Sub EstableceDataContextSecundarios(Optional ByVal Background As Boolean = False)

    End Sub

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

    Public Overrides Sub EstableceTitulo()
        Me.docpanel.Caption = "Remesa de Recibos Agentes"
    End Sub

    ''' <summary>
    ''' The search end date defaults to 30 days ahead and the remittance date to today. Grid columns
    ''' are generated from every property of vf_recibosextendidos, and gc is registered as the
    ''' selection grid whose ElementosSeleccionados the actions read.
    ''' </summary>
    Public Overrides Sub Cargado()
        teFechaFin.EditValue = Today.AddDays(30)
        teFechaRemesa.EditValue = Today

        Dim tipoDatos As Type = GetType(bdGestionSeltefen.vf_recibosextendidos)
        tsWPF.modExtensiones.AgregaTodosCampos(Me.gc, tipoDatos)
        Me.HabilitarRefresco = True

        Me.GridSeleccion = gc

        ContenedorAplicacion.btSeleccionar.IsChecked = True

    End Sub

    ''' <summary>
    ''' Reloads only on an explicit refresh, or on a background call once the grid already has data.
    ''' A first foreground call therefore leaves the grid empty until the user searches. The result
    ''' is always UsuarioModificando, even after an error.
    ''' </summary>
    Public Overrides Function EstableceDCPrincipal(Optional ByVal Background As Boolean = False,
                                                   Optional ByVal FuerzaNuevo As Boolean = False,
                                                   Optional ByVal Refrescar As Boolean = False) As Comun.EstadosAplicacion

        Try
            'Estableciendo el Data Context del Content
            If (Background AndAlso gc.ItemsSource IsNot Nothing) OrElse Refrescar Then
                ObtieneRecibosAsync(Me.bd, Background)
            End If
            ' The action list is built once, while the combo has no source. Its idAccion values 1
            ' and 2 must match the cases in ucRemesaRecibosAgentes_EjecutarAccion.
            If ContenedorAplicacion.cbAcciones.ItemsSource Is Nothing Then
                Dim listAcciones As List(Of Accion) = New List(Of Accion)
                listAcciones.Add(New Accion With {.idAccion = 1, .Descripcion = "ENVIA EMAIL A AGENTES SOLICITANDO EL PAGO DE RECIBOS"})
                listAcciones.Add(New Accion With {.idAccion = 2, .Descripcion = "GENERA APUNTE DE REMESA DE RECIBOS A AGENTES"})
                ContenedorAplicacion.cbAcciones.ItemsSource = listAcciones
                ContenedorAplicacion.beAcciones.EditValue = listAcciones.First.idAccion
            End If


        Catch ex As Exception

            If DXSplashScreen.IsActive Then
                DXSplashScreen.Close()
            End If

            DXMessageBox.Show(ex.Message, "Error")

        End Try

        Return tsWPF.Comun.EstadosAplicacion.UsuarioModificando

    End Function

    ''' <summary>
    ''' Each call replaces the shared context. Entities loaded earlier stay attached to the old one.
    ''' </summary>
    Public Overrides Function ObtieneBD() As Object

        bd = bdGestionSeltefen.gestionseltefenEntities.NuevoContexto
        Return bd

    End Function

    ''' <summary>
    ''' Permissions come from the AP.CONTABILIDAD entry for the current user. Deleting and creating
    ''' are then switched off whatever that entry allows.
    ''' </summary>
    Public Overrides Function ObtienePermisos() As tsWPF.Permisos
        Dim p As tsWPF.Permisos = bdGestionSeltefen.Utilidades.ObtienePermisos(Me.bd, "AP.CONTABILIDAD", bdGestionSeltefen.Utilidades.dsc.idUsuario)
        p.Eliminar = False
        p.Nuevos = False
        Return p
    End Function

    Public Sub New()

        MyBase.New()

        InitializeComponent()

    End Sub

    ''' <summary>
    ''' Runs when a link cell is activated. It uses the grid's current row, not the clicked cell's
    ''' row object, and matches the column name case-insensitively. Receipt codes open the receipt
    ''' form, policy numbers open the policy form, and any other column does nothing.
    ''' </summary>
    Private Sub ap_Enlazar(Celda As DevExpress.Xpf.Grid.EditGridCellData, Defecto As Boolean) Handles Me.Enlazar

        Dim dr As bdGestionSeltefen.vf_recibosextendidos = gc.CurrentItem

        Select Case CType(Celda, DevExpress.Xpf.Grid.GridColumnData).Column.FieldName.ToLower()
            Case "codigorecibo"

                Dim id As Integer = dr.idRecibo
                Dim uc As New ucRecibo
                FuncionesDinamicas.AbrirAp(New ucRecibo(id))

            Case "numeropoliza"

                Dim idp As Integer = dr.idPoliza
                FuncionesDinamicas.AbrirAp(New ucPolizaSG(idp))

        End Select

    End Sub

    ''' <summary>
    ''' The retry rule depends on Background. On a background call the first exception is rethrown.
    ''' In the foreground, failures 1 to 3 loop again and the fourth makes intentos 4, which is
    ''' above 3 and rethrows, so there are at most four attempts.
    ''' </summary>
    Public Function ObtieneRecibos(ByRef Background As Boolean, FechaFin As Date?) As List(Of bdGestionSeltefen.vf_recibosextendidos)

        Dim intentos As Integer = 0

        While True

            Try

                Dim query As IQueryable(Of bdGestionSeltefen.vf_recibosextendidos) = Nothing
                ' The payment type id is looked up by code on every attempt. First throws if the
                ' TIPP.AG enumeration is missing, and that exception goes through the same retry
                ' rule.
                Dim idTipoPago As Integer = Me.bd.enumeraciones.First(Function(x) x.Codigo = "TIPP.AG").idEnumeracion

                query = Me.bd.vf_recibosextendidos.Where(Function(x) x.idTipoPago = idTipoPago AndAlso Not x.FechaBaja.HasValue AndAlso
                                                                     Not x.FechaPago.HasValue AndAlso Not x.idRemesa.HasValue)

                ' The end date is inclusive and is applied on the server. A null date lists every
                ' pending receipt regardless of its effect date.
                If FechaFin IsNot Nothing Then
                    query = query.Where(Function(x) x.FechaEfecto <= FechaFin.Value)
                End If

                ' The rows are materialised first and then sorted in memory by company, then
                ' policy number, then policyholder.
                Return query.ToList.OrderBy(Function(x) x.Compania).ThenBy(Function(x) x.NumeroPoliza).ThenBy(Function(x) x.Tomador).ToList

            Catch ex As Exception

                If Background Then
                    Throw New Exception(ex.Message, ex)
                Else
                    intentos = intentos + 1
                    If intentos > 3 Then Throw New Exception(ex.Message, ex)
                End If

            End Try

        End While

        Return Nothing

    End Function

    ''' <summary>
    ''' Being Async Sub, callers cannot await it, so every failure is handled inside and shown in a
    ''' message box. GeneraApunte calls it right after committing and the reload finishes on its
    ''' own.
    ''' </summary>
    Public Async Sub ObtieneRecibosAsync(bd As bdGestionSeltefen.gestionseltefenEntities, Background As Boolean)

        Try

            Dim lista As List(Of bdGestionSeltefen.vf_recibosextendidos) = New List(Of bdGestionSeltefen.vf_recibosextendidos)
            Dim fechaFin As Date? = Nothing
            ' The end date is read from the editor here, on the UI thread. The worker lambda then
            ' only uses the captured local, not the control.
            If teFechaFin.EditValue IsNot Nothing Then fechaFin = CType(teFechaFin.EditValue, Date?)

            ' A background load disables the container while the query runs on the thread pool. A
            ' foreground load runs synchronously on the UI thread behind the splash screen.
            If Background Then
                ContenedorAplicacion.IsEnabled = False
                Await Task.Run(Sub()
                                   lista = ObtieneRecibos(Background, fechaFin)
                               End Sub)
            Else
                If Not DXSplashScreen.IsActive Then
                    DXSplashScreen.Show(Of SplashScreenJalberen)()
                End If
                DXSplashScreen.SetState("Buscando Recibos ...")
                lista = ObtieneRecibos(Background, fechaFin)
            End If

            gc.ItemsSource = lista
            Me.DataContext = lista

        Catch ex As Exception

            If DXSplashScreen.IsActive Then
                DXSplashScreen.Close()
            End If

            DXMessageBox.Show(ex.Message, "Error")

        Finally

            ' Runs on both paths and after errors, so the container is re-enabled and the splash
            ' closed even when the load was in the foreground.
            ContenedorAplicacion.IsEnabled = True
            If DXSplashScreen.IsActive Then
                DXSplashScreen.Close()
            End If

        End Try

    End Sub

    ''' <summary>
    ''' Search uses the foreground path, with the splash screen and up to four attempts.
    ''' </summary>
    Private Sub BtBuscar_Click(sender As Object, e As RoutedEventArgs)
        ObtieneRecibosAsync(Me.bd, False)
    End Sub

    ''' <summary>
    ''' For each agent in the selection, saves an Excel attachment and registers an outgoing mail
    ''' listing that agent's pending receipts. Nothing is marked or remitted. No transaction wraps
    ''' the loop, so an exception stops at the current agent while earlier agents' files stay saved.
    ''' </summary>
    Private Sub GeneraCorreoSolicitandoPago()

        Try

            If gc.ItemsSource Is Nothing Then
                DXMessageBox.Show("No se ha seleccionado ningún recibo", "Atención")
                Return
            End If

            Dim data As List(Of bdGestionSeltefen.vf_recibosextendidos) = CType(gc.ElementosSeleccionados, ObservableCollectionCore(Of Object)).Cast(Of bdGestionSeltefen.vf_recibosextendidos)().ToList
            If data.Count = 0 Then
                DXMessageBox.Show("No se ha seleccionado ningún recibo", "Atención")
                Return
            End If

            Dim emailRemitente As String = Me.bd.usuarios.First(Function(x) x.idUsuario = bdGestionSeltefen.Utilidades.dsc.idUsuario).email
            Dim idTipoFicheroSalida As Integer = Me.bd.enumeraciones.First(Function(X) X.Codigo = "TIPFIC.ADJCOR").idEnumeracion
            Dim cuentaCorreo As bdGestionSeltefen.cuentascorreo = Me.bd.cuentascorreo.First(Function(x) x.Codigo = "SEG.GENERALES")

            ' One group per CodigoAgente, in code order. The final count message reports the
            ' number of groups, for example 5 receipts from agents A, A, B, C, C give 3 mails.
            Dim Remesas = From x In data
                          Group By x.CodigoAgente
                      Into Group
                     Order By CodigoAgente

            For Each r In Remesas

                Dim msg As String
                Dim msgAsunto As String
                ' The agent record is found through the idAgente of the group's first row. First
                ' throws if no agent matches.
                Dim idAgente As Integer? = r.Group.First.idAgente
                Dim agente As bdGestionSeltefen.agentes = Me.bd.agentes.First(Function(x) x.idAgente = idAgente)
                Dim destinatario As String = agente.Email
                msgAsunto = "Remesa Recibos Pendientes de Pago en su Cuenta de Agente (" & Now.Date.ToString("dd-MM-yyyy") & ")"
                msg = "Distinguidos Sres., Adjunto le remitimos listado de recibos pendientes de pago que actualmente tienen en su cuenta de agente."

                ' If the agent's address list is invalid, the mail goes to the current user
                ' instead and the subject names the agent as having no email.
                If Not tsl5.Extensiones.StringExtensions.EsListaEmailsValida(destinatario) Then
                    destinatario = emailRemitente
                    msgAsunto = msgAsunto & " (Agente " & agente.Nombre & " sin correo)"
                End If

                Dim ldatos = (From x In r.Group
                              Select Numeropoliza = x.NumeroPoliza, x.NumeroRecibo, x.FechaEfecto, x.Tomador, Matrícula = x.Matricula, x.BienesAsegurados, x.TotalRecibo).ToList

                Dim ficheroSalida As Byte() = tsWPF.Utilidades.Varias.IEnumerableAExcel(ldatos)
                Dim fEnvio As New bdGestionSeltefen.ficheros With {.idTipo = idTipoFicheroSalida,
                                                                  .NombreFichero = "PendientesPagoAgente-" & agente.Codigo & "-" & Now.ToString("yyyyMMdd") & "-" & agente.Codigo & ".xlsx",
                                                                  .Descripcion = "Recibos Pendientes Pago Cuenta de Agente " & agente.Codigo,
                                                                  .Fecha = bdGestionSeltefen.Utilidades.AhoraMysql(Me.bd),
                                                                  .Fichero = ficheroSalida}
                Me.bd.ficheros.AddObject(fEnvio)
                ' Saving here assigns fEnvio.idFichero, which the mail record on the next line
                ' refers to.
                Me.bd.SaveChanges()

                bdGestionSeltefen.correos.GeneraRegistroCorreo(Me.bd, msgAsunto, msg, cuentaCorreo, destinatario, "", "", fEnvio.idFichero, False, "", emailRemitente)

            Next

            If DXSplashScreen.IsActive Then
                DXSplashScreen.Close()
            End If

            DXMessageBox.Show("Se han enviado " & Remesas.Count.ToString & " correos.", "Atención")

        Catch ex As Exception

            If DXSplashScreen.IsActive Then
                DXSplashScreen.Close()
            End If

            FuncionesDinamicas.ErrorNoControladoAp(Me, ex)
            DXMessageBox.Show(ex.Message, "Error")

        End Try

    End Sub

    ''' <summary>
    ''' Remits the selected receipts. It creates a remesa and one entry (asiento) with a single
    ''' debit line for the grand total and one credit line per agent. It creates any missing agent
    ''' account, links each receipt to the remesa with a payment date, and queues one mail with an
    ''' Excel attachment per agent. All of this is saved under one transaction, committed only at
    ''' the end.
    ''' </summary>
    Private Sub GeneraApunte()

        Dim transaccion As System.Data.Common.DbTransaction = Nothing

        Try

            If gc.ItemsSource Is Nothing Then
                DXMessageBox.Show("No se ha seleccionado ningún recibo", "Atención")
                Return
            End If

            Dim data As List(Of bdGestionSeltefen.vf_recibosextendidos) = CType(gc.ElementosSeleccionados, ObservableCollectionCore(Of Object)).Cast(Of bdGestionSeltefen.vf_recibosextendidos)().ToList
            If data.Count = 0 Then
                DXMessageBox.Show("No se ha seleccionado ningún recibo", "Atención")
                Return
            End If

            ' The fiscal year is chosen by today's date and must not be closed, while the entry
            ' and the remesa are dated with fechaRemesa from the editor.
            Dim FechaIntroduccion As Date = Today
            Dim ejercicio As bdGestionSeltefen.ejercicioscontables =
                            Me.bd.ejercicioscontables.FirstOrDefault(Function(x) x.FechaInicio <= FechaIntroduccion AndAlso
                                                                     x.FechaFin >= FechaIntroduccion AndAlso
                                                                     Not x.FechaCierre.HasValue)
            If ejercicio Is Nothing Then
                DXMessageBox.Show("No existe ningún ejercicio contable abierto para la fecha " & FechaIntroduccion.ToString, "Atención")
                Return
            End If

            Dim emailRemitente As String = Me.bd.usuarios.First(Function(x) x.idUsuario = bdGestionSeltefen.Utilidades.dsc.idUsuario).email
            Dim idTipoFicheroSalida As Integer = Me.bd.enumeraciones.First(Function(X) X.Codigo = "TIPFIC.ADJCOR").idEnumeracion
            Dim cuentaCorreo As bdGestionSeltefen.cuentascorreo = Me.bd.cuentascorreo.First(Function(x) x.Codigo = "SEG.GENERALES")

            Dim fechaRemesa As Date = Me.teFechaRemesa.EditValue

            If Not DXSplashScreen.IsActive Then
                DXSplashScreen.Show(Of SplashScreenJalberen)()
            End If
            DXSplashScreen.SetState("Remesando Recibos de Agentes ...")

            Dim codigoSituacionRemesada As Integer = Me.bd.enumeraciones.First(Function(x) x.Codigo = "SITR.RE").idEnumeracion
            Dim codigoRemesaAgente As Integer = Me.bd.enumeraciones.First(Function(x) x.Codigo = "TIPREM.AG").idEnumeracion
            Dim codigoPendientePago As Integer = Me.bd.enumeraciones.First(Function(x) x.Codigo = "TIPP.AG").idEnumeracion
            ' Loads tracked receipt entities for every receipt of this payment type with no
            ' cancellation date and no remittance. The selected view rows are later matched
            ' against this list by idRecibo.
            Dim ldatosAll As List(Of bdGestionSeltefen.recibos) =
                                        Me.bd.recibos.Where(Function(x) x.idTipoPago = codigoPendientePago AndAlso
                                                                Not x.FechaBaja.HasValue AndAlso Not x.idRemesa.HasValue).ToList
            If Me.teFechaFin.EditValue IsNot Nothing Then
                Dim fechaHasta As Date = Me.teFechaFin.EditValue
                ' Keeps receipts up to the end date plus any selected receipt. For example, with
                ' an end date of 31 May, a selected receipt dated 10 June stays in the list, so
                ' the lookup in the agent loop still finds it.
                ldatosAll = ldatosAll.Where(Function(x) x.FechaEfecto <= fechaHasta OrElse data.Any(Function(d) d.idRecibo = x.idRecibo)).ToList
            End If

            Dim numeroRemesaHisto As bdGestionSeltefen.enumeraciones =
                        Me.bd.enumeraciones.First(Function(x) x.Codigo = "CONT.NUMGEN")
            Dim conceptos As List(Of bdGestionSeltefen.conceptosapuntes) =
                                            Me.bd.conceptosapuntes.ToList

            ' The tracked counter is incremented in memory and saved with the first SaveChanges,
            ' inside the transaction. The same new value is used as NumeroGeneracion in the UPDATE
            ' before commit.
            With numeroRemesaHisto
                .ValorNumerico1 = .ValorNumerico1 + 1
            End With

            Dim remesa As New bdGestionSeltefen.remesas
            With remesa
                .IBAN = Me.bd.enumeraciones.First(Function(x) x.Codigo = "DATEMP.IBANR").ValorAlfabetico1
                .FechaCreacion = Now
                .Fecha = fechaRemesa
                .idTipo = codigoRemesaAgente
            End With
            Me.bd.remesas.AddObject(remesa)
            ' The connection is opened explicitly so the transaction can be started on it. Every
            ' later SaveChanges and the store command run inside that transaction until Commit or
            ' DeshaceTransaccion, and the connection is closed after commit.
            If Me.bd.Connection.State <> System.Data.ConnectionState.Open Then Me.bd.Connection.Open()
            transaccion = Me.bd.Connection.BeginTransaction()
            ' This first save inserts the remesa, which assigns remesa.idRemesa before it is used
            ' in the concept and document number of each line.
            Me.bd.SaveChanges()

            Dim asiento As New bdGestionSeltefen.asientos
            Me.bd.asientos.AddObject(asiento)

            With asiento
                .Fecha = fechaRemesa
                .idEjercicio = ejercicio.idEjercicio
                .Tipo = bdGestionSeltefen.tiposasientos.Normal
                .FechaIntroduccion = Now
                .idUsuario = bdGestionSeltefen.Utilidades.dsc.idUsuario
            End With

            Dim Apunte As New bdGestionSeltefen.apuntes
            With Apunte

                Dim numeroCuenta As String = "57200004"
                .asientos = asiento
                .idCuenta = Me.bd.cuentas.First(Function(x) x.NumeroCuenta = numeroCuenta And x.idEjercicio = ejercicio.idEjercicio).idCuenta
                ' The debit is the rounded sum over all selected rows, with halves rounded away
                ' from zero; for example totals 10.005 and 20.00 give 30.005, which becomes 30.01.
                ' TotalRecibo.Value throws on a row whose total is null.
                .Debe = Math.Round(data.Sum(Function(x) x.TotalRecibo.Value), 2, MidpointRounding.AwayFromZero)
                .Haber = 0
                .Concepto = "PAGO REMESA AGENTES " & remesa.idRemesa.ToString
                .idConcepto = conceptos.First(Function(x) x.Codigo = "001").idConcepto
                .NumeroDocumento = remesa.idRemesa.ToString

            End With
            asiento.apuntes.Add(Apunte)

            ' Agents are processed in code order, which fixes the order of credit lines, saves and
            ' mails.
            Dim Remesas = data.GroupBy(Function(x) x.CodigoAgente).OrderBy(Function(x) x.First.CodigoAgente)

            For Each r In Remesas

                Dim codigoAgente As String = r.First.CodigoAgente
                Dim agente As bdGestionSeltefen.agentes = Me.bd.agentes.First(Function(x) x.Codigo = codigoAgente)
                Dim cuentaContableR As String = agente.CuentaContableR
                ' If the agent's CuentaContableR account does not exist in this fiscal year, it is
                ' created, named after the group's first Agente value.
                If Not Me.bd.cuentas.Any(Function(x) x.NumeroCuenta = cuentaContableR AndAlso x.idEjercicio = ejercicio.idEjercicio) Then
                    bdGestionSeltefen.cuentas.CreaCuenta(Me.bd, ejercicio.idEjercicio, cuentaContableR, r.First.Agente, "")
                End If

                Dim ApunteR As New bdGestionSeltefen.apuntes
                With ApunteR
                    .asientos = asiento
                    .idCuenta = Me.bd.cuentas.First(Function(x) x.NumeroCuenta = agente.CuentaContableR AndAlso x.idEjercicio = ejercicio.idEjercicio).idCuenta
                    ' Each agent's credit is the rounded sum of that agent's receipts only, so it
                    ' is rounded separately from the grand-total debit.
                    .Haber = Math.Round(r.Sum(Function(x) x.TotalRecibo.Value), 2, MidpointRounding.AwayFromZero)
                    .Debe = 0
                    .Concepto = agente.Nombre
                    .idConcepto = conceptos.First(Function(x) x.Codigo = "001").idConcepto
                    .NumeroDocumento = remesa.idRemesa.ToString
                End With
                asiento.apuntes.Add(ApunteR)

                ' Recomputed after every credit line. Credit lines carry Debe 0, so Importe always
                ' equals the single debit line; for example a 30.01 debit gives Importe 30.01 on
                ' every pass.
                asiento.Importe = Math.Round(asiento.apuntes.Sum(Function(x) x.Debe), 2, MidpointRounding.AwayFromZero)
                Me.bd.SaveChanges()

                ' One database timestamp is taken per agent. Receipts that already have a payment
                ' date keep it, and only empty ones receive this value.
                Dim fechaPagoRemesa As Date = tsl5.bbdd.AhoraMysql(Me.bd)
                For Each f In r
                    ' Each SaveChanges in this loop runs inside the remittance transaction, so an
                    ' exception for a later agent rolls back earlier agents as well. First throws
                    ' if a selected row is not among the tracked receipts in ldatosAll.
                    Dim drRecibo As bdGestionSeltefen.recibos = ldatosAll.First(Function(x) x.idRecibo = f.idRecibo)
                    drRecibo.idRemesa = remesa.idRemesa
                    drRecibo.idSituacion = codigoSituacionRemesada
                    If Not drRecibo.FechaPago.HasValue Then drRecibo.FechaPago = fechaPagoRemesa
                Next
                Me.bd.SaveChanges()

                Dim msg As String
                Dim msgAsunto As String
                Dim destinatario As String = agente.Email
                ' Mail for the agent whose code is "1" is redirected from its own address to a
                ' fixed address.
                If agente.Codigo = "1" Then
                    destinatario = "remesas@agencia.example"
                End If
                msgAsunto = "Remesa Recibos Cuenta Agente (" & Now.Date.ToString("dd-MM-yyyy") & ")"
                msg = "Distinguidos Sres., Adjunto le remitimos remesa de recibos a su cuenta de agente."
                ' The current user is copied on every mail. When the mail falls back to the user
                ' as the main recipient, the copy is cleared so they are not sent it twice.
                Dim destinatarioCopia As String = emailRemitente

                If Not tsl5.Extensiones.StringExtensions.EsListaEmailsValida(destinatario) Then
                    destinatario = emailRemitente
                    msgAsunto = msgAsunto & " (Agente " & agente.Nombre & " sin correo)"
                    destinatarioCopia = ""
                End If

                Dim ldatos = (From x In r
                              Select Numeropoliza = x.NumeroPoliza, x.NumeroRecibo, x.FechaEfecto, x.FechaPago, x.Tomador, Matrícula = x.Matricula, x.BienesAsegurados, x.TotalRecibo).ToList

                Dim ficheroSalida As Byte() = tsWPF.Utilidades.Varias.IEnumerableAExcel(ldatos)
                Dim fEnvio As New bdGestionSeltefen.ficheros With {.idTipo = idTipoFicheroSalida,
                                                                  .NombreFichero = "RemesaAgente-" & agente.Codigo & "-" & Now.ToString("yyyyMMdd") & "-" & agente.Codigo & ".xlsx",
                                                                  .Descripcion = "Remesa a Agente " & agente.Codigo,
                                                                  .Fecha = bdGestionSeltefen.Utilidades.AhoraMysql(Me.bd),
                                                                  .Fichero = ficheroSalida}
                Me.bd.ficheros.AddObject(fEnvio)
                Me.bd.SaveChanges()

                bdGestionSeltefen.correos.GeneraRegistroCorreo(Me.bd, msgAsunto, msg, cuentaCorreo, destinatario, "", destinatarioCopia, fEnvio.idFichero, False, "", emailRemitente)

            Next

            ' Links the remesa to its entry only after all lines and receipts are saved, then
            ' saves that link within the transaction.
            remesa.asientos = asiento
            Me.bd.SaveChanges()

            ' Raw SQL runs through the same connection inside the open transaction. It stamps rows
            ' of registrosactualizados that have no creation date and carry this run's counter
            ' value.
            Me.bd.ExecuteStoreCommand("UPDATE registrosactualizados " &
                                    " SET FechaCreacion=Now() where FechaCreacion Is null and NumeroGeneracion={0};", numeroRemesaHisto.ValorNumerico1)

            transaccion.Commit()
            transaccion = Nothing
            Me.bd.Connection.Close()

            ' The list is reloaded in the foreground, so remitted receipts, which now have a
            ' remittance, disappear from the grid.
            ObtieneRecibosAsync(Me.bd, False)

            If DXSplashScreen.IsActive Then
                DXSplashScreen.Close()
            End If

        Catch ex As Exception

            ' Only a transaction that was started and not yet committed is rolled back. Failures
            ' before BeginTransaction have saved nothing in this method.
            If transaccion IsNot Nothing Then
                ' The rolled-back rows are dropped from the context, so a retry reads them as stored.
                Me.bd.DeshaceTransaccion(transaccion)
                transaccion = Nothing
            End If

            If DXSplashScreen.IsActive Then
                DXSplashScreen.Close()
            End If

            FuncionesDinamicas.ErrorNoControladoAp(Me, ex)
            DXMessageBox.Show(ex.Message, "Error")

        End Try

    End Sub

    ''' <summary>
    ''' idAccion comes from the action combo. Values 1 and 2 are the entries built in
    ''' EstableceDCPrincipal, and any other value is ignored.
    ''' </summary>
    Private Sub ucRemesaRecibosAgentes_EjecutarAccion(sender As Object, e As DevExpress.Xpf.Bars.ItemClickEventArgs, idAccion As Integer) Handles Me.EjecutarAccion

        Select Case idAccion
            Case 1
                GeneraCorreoSolicitandoPago()
            Case 2
                GeneraApunte()
        End Select

    End Sub

End Class
