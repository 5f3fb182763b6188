' Shows the vf_recibosextendidos rows returned by ObtieneRecibosPendientesDescobro in grid gc and,
' on save, books the selected receipts against their companies. ObtieneBD fills the shared bd
' context, which loading, permissions and the save handler all use. EstableceDCPrincipal starts
' ObtieneRecibosAsync, which calls the retrying ObtieneRecibos and binds the list. The
' AntesGuardar handler cancels the base save and does its own writes. For each company it records
' a company liquidation, a three-line journal entry and any agent payment regularizations, mostly
' inside one transaction, then reloads the list.
Imports System.Data.Objects.DataClasses
Imports System.Data.Objects.SqlClient
Imports System.Windows
Imports DevExpress.Xpf.Core
Imports DevExpress.Xpf.Ribbon
Imports DevExpress.Xpf.Layout.Core
Imports DevExpress.Xpf.Docking
Imports DevExpress.Xpf.Accordion
Imports DevExpress.Xpf.DocumentViewer
Imports DevExpress.Xpf.Grid
Imports DevExpress.Xpf.Bars
Imports bd = bdGestionSeltefen
Imports tsDt = tsWPF.tsDataTypes
Imports ts = tsWPF
Imports tsc = tsWPF.Comun
Imports tsbd = tsl5.bbdd

Public Class ucDescobrosCia
    Inherits tsWPF.tsUserControl

    ''' <summary>
    ''' Context created by ObtieneBD. Every query here goes through this field, and the save handler
    ''' opens its connection and a transaction on it.
    ''' </summary>
    Private bd As bd.gestionseltefenEntities

    '' '@codigo_aplicacion = DescobrosCia
    Public Overrides ReadOnly Property idRegistroAplicacionActual() As String
        Get
            Return "DescobrosCia"
        End Get
    End Property

    Public Overrides ReadOnly Property DescripcionRegistro() As String
        Get
            Return "Recibos"
        End Get
    End Property

    '' '@codigo_tabla = recibos
    Public Overrides ReadOnly Property NombreTablaBase() As String
        Get
            Return "recibos"
        End Get
    End Property

    Public Overrides Sub EstableceDataContextSecundarios(Optional Background As Boolean = False)

    End Sub

    Public Overrides Sub EstableceTitulo()
        Me.docpanel.Caption = "Descobros de Recibos a Compañías"
    End Sub

    Public Overrides Sub Cargado()
        ' The splash is opened only if none is active, so a caller that already shows one keeps
        ' it.
        If Not DXSplashScreen.IsActive Then DXSplashScreen.Show(Of tsWPF.SplashScreenJalberen)(WindowStartupLocation.CenterScreen)
        DXSplashScreen.SetState("Cargando aplicación ...")

        Dim Tipo As Type = GetType(bdGestionSeltefen.vf_recibosextendidos)
        ' The columns come from the same vf_recibosextendidos type that the load binds, so each
        ' field of the view gets a column.
        tsWPF.modExtensiones.AgregaTodosCampos(gc, Tipo, False, True)

        Me.HabilitarRefresco = True
        GridSeleccion = gc

        ContenedorAplicacion.btSeleccionar.IsChecked = True
        ContenedorAplicacion.btGuardar.IsVisible = True

        If DXSplashScreen.IsActive Then DXSplashScreen.Close()
    End Sub

    Public Overrides Function EstableceDCPrincipal(Optional Background As Boolean = False,
                                                   Optional FuerzaNuevo As Boolean = False,
                                                   Optional Refrescar As Boolean = False) As tsc.EstadosAplicacion
        Try
            ' The call is not awaited, so this returns ActualizandoDatos at once and the grid
            ' fills when the load ends. ObtieneRecibosAsync catches its own errors, so this Catch
            ' only sees errors raised before it starts.
            ObtieneRecibosAsync(bd, Background)
        Catch ex As Exception
            If DXSplashScreen.IsActive Then DXSplashScreen.Close()
            DXMessageBox.Show(ex.Message, "Error")
        End Try
        Return tsc.EstadosAplicacion.ActualizandoDatos
    End Function

    Public Overrides Function ObtieneBD() As Object
        ' The new context replaces the field, and later queries and saves use it. ObtienePermisos
        ' reads the same field, so it relies on this having run first.
        bd = bdGestionSeltefen.gestionseltefenEntities.NuevoContexto(False, False, True, Nothing, True, Nothing)
        Return bd
    End Function

    Public Overrides Function ObtienePermisos() As tsWPF.Permisos
        ObtienePermisos = bdGestionSeltefen.Utilidades.ObtienePermisos(bd, "AP.CONTABILIDAD", bdGestionSeltefen.Utilidades.dsc.idUsuario)
        ' Deleting and creating records are turned off whatever the stored permissions allow,
        ' because this screen only works on existing receipts.
        ObtienePermisos.Eliminar = False
        ObtienePermisos.Nuevos = False
    End Function

    Sub New()
        MyBase.New()
        InitializeComponent()
    End Sub

    Private Sub ap_Enlazar(Celda As EditGridCellData, Defecto As Boolean) Handles Me.Enlazar
        ' Uses the grid's current row, not the row of the clicked cell, so the link acts on
        ' whichever receipt is current. Fields other than the two below do nothing.
        Dim c As bd.vf_recibosextendidos = gc.CurrentItem

        Select Case Celda.Column.FieldName.ToLower
            Case "codigorecibo"
                Dim _id = c.idRecibo
                Dim cn As New ucRecibo(Nothing, Nothing, Nothing)
                FuncionesDinamicas.AbrirAp(New ucRecibo(_id, Nothing, Nothing), "")
            Case "numeropoliza"
                Dim _id = c.idPoliza
                FuncionesDinamicas.AbrirAp(New ucPolizaSG(_id, Nothing, Nothing), "")
        End Select
    End Sub

    ''' <summary>
    ''' With Background false there is no Await, so the whole body runs on the caller's thread
    ''' before the call returns. With true, the query runs on a pool thread while the container is
    ''' disabled, and binding resumes on the UI context.
    ''' </summary>
    Async Sub ObtieneRecibosAsync(bd As bd.gestionseltefenEntities, Background As Boolean)
        Try
            Dim Recibos As New List(Of bd.vf_recibosextendidos)
            If Background Then
                ContenedorAplicacion.IsEnabled = False
                Await Task.Run(Sub()
                                   Recibos = Me.ObtieneRecibos(bd, Background)
                               End Sub)
            Else
                If Not DXSplashScreen.IsActive Then DXSplashScreen.Show(Of tsWPF.SplashScreenJalberen)(WindowStartupLocation.CenterScreen)
                DXSplashScreen.SetState("Buscando Recibos ...")
                Recibos = Me.ObtieneRecibos(bd, Background)
            End If

            ' The same list is set as the grid source and the control's DataContext, so both show
            ' the same rows.
            gc.ItemsSource = Recibos
            Me.DataContext = Recibos

        Catch ex As Exception
            If DXSplashScreen.IsActive Then DXSplashScreen.Close()
            DXMessageBox.Show(ex.Message, "Error")
        Finally
            ' Runs on every path, so the container is enabled again even after a failure, or when
            ' the foreground branch never disabled it.
            ContenedorAplicacion.IsEnabled = True
            If DXSplashScreen.IsActive Then DXSplashScreen.Close()
        End Try
    End Sub

    ''' <summary>
    ''' Tries the query up to four times. After the fourth failure the error is passed on to the
    ''' caller.
    ''' </summary>
    Function ObtieneRecibos(ByRef DataContext As Object, ByRef Background As Boolean) As List(Of bd.vf_recibosextendidos)
        ObtieneRecibos = Nothing

        Dim Recibos As List(Of bd.vf_recibosextendidos)
        Dim Intentos As Integer = 0
        Do While True
            Try
                ' The query uses the class field bd. The DataContext and Background arguments are
                ' not read.
                Recibos = bd.ObtieneRecibosPendientesDescobro
            Catch ex As Exception
                Intentos += 1
                If Intentos > 3 Then
                    Throw
                Else
                    ' Jumps to the label just before Loop, so the next pass runs the query again.
                    ' Exit Do is reached only when the query succeeds.
                    GoTo reintento
                End If
            End Try

            ' Reached after a success.
            Exit Do
reintento:
        Loop

        Return Recibos
    End Function

    Private Sub ucDescobrosCia_AntesGuardar(sender As Object, e As ItemClickEventArgs, ByRef Cancelar As Boolean, ByRef MensajesError As Hashtable, EliminacionManual As Integer) Handles Me.AntesGuardar
        Dim transaccion As System.Data.Common.DbTransaction = Nothing
        Try
            ' The base save is always cancelled, because this handler writes everything itself
            ' through bd.SaveChanges. From the generation number on, the saves share one
            ' transaction, so an exception part-way through undoes them all.
            Cancelar = True
            ' An empty selection ends the handler with Cancelar already True, so nothing is saved
            ' and no transaction exists.
            Dim rs As List(Of bd.vf_recibosextendidos) = gc.ElementosSeleccionados.OfType(Of bd.vf_recibosextendidos).ToList
            If rs.Count = 0 Then
                DXMessageBox.Show("No se ha seleccionado ningún recibo")
                Exit Sub
            End If
            If gc.ItemsSource Is Nothing Then
                DXMessageBox.Show("No se ha seleccionado ningún recibo", "Atención")
                Exit Sub
            End If

            If Not DXSplashScreen.IsActive Then DXSplashScreen.Show(Of tsWPF.SplashScreenJalberen)(WindowStartupLocation.CenterScreen)
            DXSplashScreen.SetState("Descobrando Recibos ...")

            ' The server date without its time. It chooses the fiscal year and becomes the journal
            ' entry date.
            Dim brc As Date = tsbd.AhoraMysql(bd).Date
            ' The year must contain that date and have no FechaCierre. If there is none, the
            ' exception reaches the Catch while transaccion is still Nothing, so nothing is rolled
            ' back.
            Dim eje = bd.ejercicioscontables.FirstOrDefault(Function(x) x.FechaInicio <= brc And x.FechaFin >= brc And x.FechaCierre.HasValue = False)
            If eje Is Nothing Then
                Throw New Exception("No existe ningún ejercicio contable abierto para la fecha " & brc.ToString)
            End If

            ' One group per CodigoCia, processed in ascending string order of the code.
            Dim RsOrganizados As List(Of IGrouping(Of String, bd.vf_recibosextendidos)) = rs.GroupBy(Function(x) x.CodigoCia).OrderBy(Function(x) x.First.CodigoCia).ToList

            ' Loads the year's 4400, 7050 and 4190 accounts once. The loop below adds any that are
            ' missing, so the later First lookups by account number find them. This happens before
            ' the transaction is opened.
            Dim CuentasCompanias As List(Of bd.cuentas) = eje.cuentas.Where(Function(x) x.NumeroCuenta.StartsWith("4400") Or x.NumeroCuenta.StartsWith("7050") Or x.NumeroCuenta.StartsWith("4190")).ToList

            '' '@comentario = Comprobamos que las cuentas de la compañía existen
            For Each cia In RsOrganizados
                ' Each account number is the prefix joined with the company code. For example,
                ' code "12" gives "440012", "705012" and "419012".
                Dim cta4400 As String = "4400" & cia.First.CodigoCia
                If Not CuentasCompanias.Any(Function(x) x.NumeroCuenta = cta4400) Then CuentasCompanias.Add(bdGestionSeltefen.cuentas.CreaCuenta(bd, eje.idEjercicio, cta4400, "RBOS A COBRAR " & cia.First.Compania, ""))
                Dim cta70501 As String = "7050" & cia.First.CodigoCia
                If Not CuentasCompanias.Any(Function(x) x.NumeroCuenta = cta70501) Then CuentasCompanias.Add(bdGestionSeltefen.cuentas.CreaCuenta(bd, eje.idEjercicio, cta70501, "COMISIONES " & cia.First.Compania, ""))
                Dim cta41901 As String = "4190" & cia.First.CodigoCia
                If Not CuentasCompanias.Any(Function(x) x.NumeroCuenta = cta41901) Then CuentasCompanias.Add(bdGestionSeltefen.cuentas.CreaCuenta(bd, eje.idEjercicio, cta41901, cia.First.Compania, ""))
            Next

            Dim ConceptosApunte As List(Of bd.conceptosapuntes) = bd.conceptosapuntes.ToList

            '' '@comentario = creamos la geeracion de liquidaciones de compañias
            Dim idtipoliquidacion As Integer = bd.enumeraciones.First(Function(x) x.Codigo = "TIPLIQ.DESCOBRO").idEnumeracion
            Dim Fecha As Date = tsbd.AhoraMysql(bd)
            ' This counter is raised by one per save run. If it holds 41, it becomes 42, every
            ' liquidation of this run gets 42, and the closing UPDATE selects rows by 42.
            Dim NumLiq As bd.enumeraciones = bd.enumeraciones.First(Function(x) x.Codigo = "CONT.NUMGEN")
            NumLiq.ValorNumerico1 += 1
            If bd.Connection.State <> System.Data.ConnectionState.Open Then bd.Connection.Open()
            ' The connection is opened by hand so the transaction spans every SaveChanges that
            ' follows, starting with the counter increment.
            transaccion = bd.Connection.BeginTransaction()
            bd.SaveChanges()

            Dim Companias As List(Of bd.companias) = bd.companias.ToList

            For Each _rs In RsOrganizados
                ' First throws if no company has the group's code. The Catch then rolls back
                ' everything done so far.
                Dim Cia As bd.companias = Companias.First(Function(x) x.Codigo = _rs.First.CodigoCia)

                ' A company payment that is still unpaid (no FechaPago) is reused. Otherwise a new
                ' one is added, so each company has at most one open payment from this path.
                Dim pago As bd.pagosliquidacionescias = bd.pagosliquidacionescias.FirstOrDefault(Function(x) x.FechaPago.HasValue = False And x.idCia = Cia.idCompania)
                If pago Is Nothing Then
                    pago = New bd.pagosliquidacionescias
                    bd.pagosliquidacionescias.AddObject(pago)
                    With pago
                        .idCia = Cia.idCompania
                        .FechaCreacion = Now
                    End With
                End If

                '' '@comentario = Creamos las liquidaciones de las compañias con el importe
                Dim LQCia As New bd.liquidacionescompanias
                With LQCia
                    .idTipoLiquidacion = idtipoliquidacion
                    .Fecha = Fecha
                    .NumeroGeneracion = CType(NumLiq.ValorNumerico1, Integer?)
                    .ReferenciaHP = "*NUEVO*"
                    ' The liquidation amount is the negated sum of LiquidoCia, rounded to cents.
                    ' For example, receipts of 120 and 30.5 give -150.5.
                    .Importe = Math.Round(_rs.Sum(Function(x) x.LiquidoCia * -1), 2, MidpointRounding.AwayFromZero)
                End With
                bd.liquidacionescompanias.AddObject(LQCia)
                LQCia.pagosliquidacionescias = pago
                ' The payment total is recomputed over all of its liquidations, including the one
                ' just linked, rather than just adding the new amount.
                pago.ImporteLiquidaciones = Math.Round(pago.liquidacionescompanias.Sum(Function(x) x.Importe), 2, MidpointRounding.AwayFromZero)
                bd.SaveChanges()

                '' '@comentario = Creamos un asiento apra cada liquidación de la compañía
                '' '@comentario = Creamos el asiento contable de la liquidación
                Dim asiento As New bd.asientos
                bd.asientos.AddObject(asiento)
                With asiento
                    .Fecha = brc
                    .idEjercicio = eje.idEjercicio
                    .Tipo = tsbd.TipoAsiento.Manual
                    .FechaIntroduccion = Now
                    .idUsuario = bdGestionSeltefen.Utilidades.dsc.idUsuario
                End With

                '' '@comentario = Creamos primero el apunte de la cuenta de venta
                Dim apunte1 As New bd.apuntes
                With apunte1
                    .asientos = asiento

                    Dim numcta1 As String = "4190" & _rs.First.CodigoCia
                    .idCuenta = CuentasCompanias.First(Function(x) x.NumeroCuenta = numcta1).idCuenta
                    .Haber = 0
                    ' Debit to 4190 is the group's LiquidoCia total.
                    .Debe = Math.Round(_rs.Sum(Function(x) x.LiquidoCia), 2, MidpointRounding.AwayFromZero)
                    .Concepto = _rs.First.Compania & " (DESCOBRO)"
                    .idConcepto = ConceptosApunte.First(Function(x) x.Codigo = "007").idConcepto
                End With
                asiento.apuntes.Add(apunte1)

                '' '@comentario = Creamos el apunte de comisiones a la compañía
                Dim apunte2 As New bd.apuntes
                With apunte2
                    .asientos = asiento
                    Dim numcta2 As String = "7050" & _rs.First.CodigoCia
                    .idCuenta = CuentasCompanias.First(Function(x) x.NumeroCuenta = numcta2).idCuenta
                    ' Debit to 7050 is the commission total. A receipt with no TotalComision makes
                    ' .Value throw, and the Catch rolls back.
                    .Debe = Math.Round(_rs.Sum(Function(x) x.TotalComision.Value), 2, MidpointRounding.AwayFromZero)
                    .Haber = 0
                    .Concepto = _rs.First.Compania & " (DESCOBRO)"
                    .idConcepto = ConceptosApunte.First(Function(x) X.Codigo = "008").idConcepto
                End With
                asiento.apuntes.Add(apunte2)

                Dim apunte3 As New bd.apuntes
                With apunte3
                    .asientos = asiento
                    Dim numcta3 As String = "4400" & _rs.First.CodigoCia
                    .idCuenta = CuentasCompanias.First(Function(x) x.NumeroCuenta = numcta3).idCuenta
                    .Debe = 0
                    ' Credit to 4400 is the receipt total. With one receipt of TotalRecibo 100,
                    ' TotalComision 10 and LiquidoCia 90, the debits of 90 + 10 equal the credit
                    ' of 100.
                    .Haber = Math.Round(_rs.Sum(Function(x) x.TotalRecibo.Value), 2, MidpointRounding.AwayFromZero)
                    .Concepto = _rs.First.Compania & " (DESCOBRO)"
                    .idConcepto = ConceptosApunte.First(Function(X) X.Codigo = "007").idConcepto
                End With
                asiento.apuntes.Add(apunte3)
                ' The entry amount is the sum of the debit sides only. In the example above it is
                ' 100.
                asiento.Importe = asiento.apuntes.Sum(Function(x) x.Debe)

                bd.SaveChanges()

                Dim idTipoLiqAgenteAR = bd.enumeraciones.First(Function(x) x.Codigo = "CABA.DES").idEnumeracion
                Dim idTipoLiqAgente As Integer = bd.enumeraciones.First(Function(x) x.Codigo = "TIPLIQAG.LIQUIDACION").idEnumeracion
                For Each r In _rs
                    Dim cob As bd.recibos = bd.recibos.First(Function(x) x.idRecibo = r.idRecibo)

                    Dim recibosliqcie As New bdGestionSeltefen.liquidacionescompaniasrecibos
                    recibosliqcie.idRecibo = cob.idRecibo
                    ' Each receipt is linked to the company liquidation with its agent commission
                    ' negated.
                    recibosliqcie.Importe = cob.ComisionAgente * -1
                    LQCia.liquidacionescompaniasrecibos.Add(recibosliqcie)

                    '' '@comentario = Creamos la regualrización del pago del importe descobrado
                    Dim LiqAgenteARRelacionada As bd.liquidacionesagenterecibos = Nothing
                    ' Takes the agent liquidation line of type TIPLIQAG.LIQUIDACION with the
                    ' latest date, that is, the last time the agent was paid for this receipt.
                    LiqAgenteARRelacionada = cob.liquidacionesagenterecibos.OrderByDescending(Function(x) x.liquidacionesagentes.Fecha).FirstOrDefault(Function(x) x.liquidacionesagentes.idTipoLiquidacion = idTipoLiqAgente)

                    Dim cob_liqAgente As bd.liquidacionesagenterecibos = Nothing
                    If Not LiqAgenteARRelacionada Is Nothing Then
                        ' Looks for a line of the same type that has a regularization and is dated
                        ' on or after that payment. It may be the same line found above.
                        cob_liqAgente = cob.liquidacionesagenterecibos.OrderByDescending(Function(x) x.liquidacionesagentes.Fecha).FirstOrDefault(Function(x) x.liquidacionesagentes.idTipoLiquidacion = idTipoLiqAgente AndAlso x.idRegularizacion.HasValue AndAlso x.liquidacionesagentes.Fecha >= LiqAgenteARRelacionada.liquidacionesagentes.Fecha)
                    End If

                    ' A regularization is written only if the agent was paid and no regularized
                    ' line follows. A receipt with no payment gets none.
                    If Not LiqAgenteARRelacionada Is Nothing AndAlso cob_liqAgente Is Nothing Then
                        ' An existing regularization for this receipt and agent that is not yet in
                        ' an agent liquidation is updated. Otherwise a new one is added, so
                        ' repeats do not duplicate it.
                        Dim rpa As bd.regularizacionespagosagentes = cob.regularizacionespagosagentes.FirstOrDefault(Function(x) x.idLiquidacionAgente Is Nothing AndAlso x.idAgente = cob.idAgente)
                        If rpa Is Nothing Then
                            rpa = New bd.regularizacionespagosagentes
                            bd.regularizacionespagosagentes.AddObject(rpa)
                        End If
                        With rpa
                            .idRecibo = cob.idRecibo
                            ' The amount to recover is the amount of the agent liquidation line
                            ' found above.
                            .Importe = LiqAgenteARRelacionada.Importe
                            .idLiquidacionARRelacionada = LiqAgenteARRelacionada.idliquidacionesagenterecibo
                            .Tipo = bdGestionSeltefen.tipocomision.ComisionAgente
                            .Concepto = "RECIBO " & cob.CodigoRecibo & " DESCOBRADO"
                            .FechaCreacion = Now
                            .idAgente = cob.idAgente.Value
                        End With
                    End If
                Next
                bd.SaveChanges()
            Next

            '' '@comentario = Blanqueamos todos los registros temporales que hemos creado del número de generación que acabamos de generar
            bd.ExecuteStoreCommand("UPDATE registrosactualizados  SET FechaCreacion=Now() where FechaCreacion Is null and NumeroGeneracion={0};", NumLiq.ValorNumerico1)
            transaccion.Commit()
            ' Cleared after commit so that, if the refresh below throws, the Catch does not try to
            ' roll back a committed transaction.
            transaccion = Nothing
            bd.Connection.Close()

            '' '@comentario = Refrescamos los recibos 
            ObtieneRecibosAsync(bd, False)

            ' Runs after the synchronous reload, so the list already omits the receipts just
            ' processed.
            RefrescaAplicaciones()

            If DXSplashScreen.IsActive Then DXSplashScreen.Close()
        Catch ex As Exception
            If transaccion IsNot Nothing Then
                ' The rolled-back rows are dropped from the context, so a retry reads them as stored.
                bd.DeshaceTransaccion(transaccion)
            End If
            If DXSplashScreen.IsActive Then DXSplashScreen.Close()
            FuncionesDinamicas.ErrorNoControladoAp(Me, ex)
            DXMessageBox.Show(ex.Message, "Error")
        End Try
    End Sub

    Private Sub ucDescobrosCia_DespuesCancelarGuardar(sender As System.Object, e As DevExpress.Xpf.Bars.ItemClickEventArgs, OpcionGuardado As Integer) Handles Me.DespuesCancelarGuardar
        ' The same refresh runs when a save is cancelled, which includes every save here, since
        ' AntesGuardar always sets Cancelar.
        RefrescaAplicaciones()
    End Sub
End Class
