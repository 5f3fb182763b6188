' Lists receipts that have not yet been invoiced and turns a user selection of them into one
' accounting entry. Receipts are read from the vf_recibosextendidos view by ObtieneRecibos, either
' on a worker task or behind a splash screen through ObtieneRecibosAsync, and bound to grid gc.
' Pressing save is intercepted by the AntesGuardar handler, which cancels the normal save and
' passes the selected rows to GeneraAsientoFacturacion. That method creates any missing
' per-company accounts, writes three lines per company into a single entry, and stamps each
' receipt with the invoice date, a new situation and the entry id. All of it works on the context
' held in bd, which ObtieneBD must create first.
Imports System
Imports System.ComponentModel
Imports System.Windows
Imports bdGestionSeltefen
Imports tsWPF

Public Class ucFacturacionRecibos
    Inherits tsUserControl

    ''' <summary>
    ''' Entity context created by ObtieneBD and shared by the permission lookup, the receipt queries
    ''' and the billing run.
    ''' </summary>
    Dim bd As gestionseltefenEntities


    Public Overrides ReadOnly Property idRegistroAplicacionActual As String
        Get
            Return "FacturacionRecibos"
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
        docpanel.Caption = "Facturación de Recibos"
    End Sub


    ''' <summary>
    ''' Builds the grid columns from the properties of vf_recibosextendidos, makes gc the selection
    ''' grid with selection mode switched on, and shows the save button, whose press runs the
    ''' billing in AntesGuardar.
    ''' </summary>
    Public Overrides Sub Cargado()
        Dim t As Type = GetType(vf_recibosextendidos)
        AgregaTodosCampos(gc, t, False, True)
        HabilitarRefresco = True
        GridSeleccion = gc
        ContenedorAplicacion.btSeleccionar.IsChecked = True
        ContenedorAplicacion.btGuardar.IsVisible = True
    End Sub

    ''' <summary>
    ''' Nothing loads on first display: the query runs only when a background refresh finds the grid
    ''' already filled or a refresh is forced, so otherwise the grid stays empty until the search
    ''' button is used. The result is always Navegando, even after an error.
    ''' </summary>
    Public Overrides Function EstableceDCPrincipal(Optional Background As Boolean = False, Optional FuerzaNuevo As Boolean = False, Optional Refrescar As Boolean = False) As Comun.EstadosAplicacion
        Try
            If (Background AndAlso gc.ItemsSource IsNot Nothing) Or Refrescar Then
                Call ObtieneRecibosAsync(bd, Background)
            End If
        Catch ex As Exception
            If DevExpress.Xpf.Core.DXSplashScreen.IsActive Then DevExpress.Xpf.Core.DXSplashScreen.Close()
            DevExpress.Xpf.Core.DXMessageBox.Show(ex.Message, "Error")
        End Try
        Return Comun.EstadosAplicacion.Navegando
    End Function

    Public Overrides Function ObtieneBD() As Object
        ' The new context is stored in bd as well as returned; ObtienePermisos and the queries
        ' below read that field, so this has to run before them.
        bd = gestionseltefenEntities.NuevoContexto(False, False, True, Nothing, True, Nothing)
        Return bd
    End Function
    ''' <summary>
    ''' Takes the user's rights for AP.CONTABILIDAD but always removes deleting and creating.
    ''' </summary>
    Public Overrides Function ObtienePermisos() As tsWPF.Permisos
        Dim p As tsWPF.Permisos = Utilidades.ObtienePermisos(bd, "AP.CONTABILIDAD", Utilidades.dsc.idUsuario)
        p.Eliminar = False
        p.Nuevos = False
        Return p
    End Function

    Public Sub New()

        ' Llamada necesaria para el diseñador.
        InitializeComponent()

        ' Agregue cualquier inicialización después de la llamada a InitializeComponent().

    End Sub


    ''' <summary>
    ''' Opens a detail screen for the grid's current row: the receipt code column opens ucRecibo
    ''' with that row's idRecibo, the policy number column opens ucPolizaSG with its idPoliza, and
    ''' other columns do nothing.
    ''' </summary>
    Private Sub ap_Enlazar(Celda As DevExpress.Xpf.Grid.EditGridCellData, Defecto As Boolean) Handles Me.Enlazar
        Dim r As vf_recibosextendidos = gc.CurrentItem
        Select Case Celda.Column.FieldName.ToLower
            Case "codigorecibo"
                Dim idRecibo As Integer = r.idRecibo
                Dim ap As New ucRecibo(Nothing, Nothing, Nothing)
                AbrirAp(New ucRecibo(idRecibo, Nothing, Nothing), "")
            Case "numeropoliza"
                Dim idPoliza As Integer = r.idPoliza
                AbrirAp(New ucPolizaSG(idPoliza, Nothing, Nothing), "")
        End Select
    End Sub
    ''' <summary>
    ''' Returns view rows with no invoice date, a payment type that is neither the TIPP.CIA nor the
    ''' TIPP.FAE enumeration, a situation that is empty or differs from SITR.1, and a non-zero
    ''' total. With FechaFin set, only receipts whose effect date is on or before it are kept.
    ''' </summary>
    Public Function ObtieneRecibos(ByRef DataContext As Object, ByRef Background As Boolean, FechaFin As Date?) As List(Of vf_recibosextendidos)
        Dim intentos As Integer = 0
        While True
            Try
                ' First throws if one of these enumeration codes is missing; that error is retried
                ' like a failed query.
                Dim idSituacionExp As Integer = (From x In bd.enumeraciones Where x.Codigo = "TIPP.CIA").First.idEnumeracion
                Dim idSituacionForm As Integer = (From x In bd.enumeraciones Where x.Codigo = "TIPP.FAE").First.idEnumeracion
                Dim idSituacionElab As Integer = (From x In bd.enumeraciones Where x.Codigo = "SITR.1").First.idEnumeracion
                Dim Recs = From x In bd.vf_recibosextendidos Where x.FechaFacturacion.HasValue = False AndAlso
                            x.idTipoPago <> idSituacionExp AndAlso
                            x.idTipoPago <> idSituacionForm AndAlso
                            (x.idSituacion.HasValue = False OrElse x.idSituacion.Value <> idSituacionElab) AndAlso
                            x.TotalRecibo.Value <> 0
                ' The date condition is composed onto the query before ToList, so it is applied in
                ' the database.
                If FechaFin IsNot Nothing Then Recs = From x In Recs Where x.FechaEfecto <= FechaFin
                Return Recs.ToList
            Catch ex As Exception
                ' A failed query is retried. After the fourth failure the exception is passed to
                ' the caller.
                intentos += 1
                If intentos > 3 Then
                    Throw
                Else
                    Continue While
                End If

            End Try
        End While
        Return Nothing
    End Function
    ''' <summary>
    ''' The search button always runs the query in the foreground, behind the splash screen.
    ''' </summary>
    Private Sub BtBuscar_Click(sender As Object, e As RoutedEventArgs)
        ObtieneRecibosAsync(bd, False)
    End Sub

    ''' <summary>
    ''' The end date is read from teFechaFin on the UI thread before any work starts. In background
    ''' mode the whole container is disabled and the query runs on a worker task; otherwise a splash
    ''' screen is shown and the query blocks the UI thread. Finally re-enables the container and
    ''' closes the splash in both modes, also after an error.
    ''' </summary>
    Public Async Sub ObtieneRecibosAsync(bd As gestionseltefenEntities, Background As Boolean)
        Try
            Dim Recs As New List(Of vf_recibosextendidos)
            Dim FechaFin As Date? = Nothing
            If teFechaFin.EditValue IsNot Nothing Then FechaFin = teFechaFin.EditValue
            If Background Then
                ContenedorAplicacion.IsEnabled = False
                Await Task.Run(Sub() Recs = ObtieneRecibos(bd, Background, FechaFin))
            Else
                If Not DevExpress.Xpf.Core.DXSplashScreen.IsActive Then DevExpress.Xpf.Core.DXSplashScreen.Show(Of SplashScreenJalberen)()
                DevExpress.Xpf.Core.DXSplashScreen.SetState("Buscando Recibos ...")
                Recs = ObtieneRecibos(bd, Background, FechaFin)
            End If
            gc.ItemsSource = Recs
            Me.DataContext = Recs
        Catch ex As Exception
            If DevExpress.Xpf.Core.DXSplashScreen.IsActive Then DevExpress.Xpf.Core.DXSplashScreen.Close()
            DevExpress.Xpf.Core.DXMessageBox.Show(ex.Message, "Error")
        Finally
            ContenedorAplicacion.IsEnabled = True
            If DevExpress.Xpf.Core.DXSplashScreen.IsActive Then DevExpress.Xpf.Core.DXSplashScreen.Close()
        End Try
    End Sub

    ''' <summary>
    ''' Cancelar is set first so the framework's own save never runs; this handler does the billing
    ''' itself. Nothing is billed when the grid has no list or no row is selected. After billing the
    ''' grid is emptied, so another run needs a new search.
    ''' </summary>
    Private Sub ucFacturacionRecibos_AntesGuardar(sender As Object, e As DevExpress.Xpf.Bars.ItemClickEventArgs, ByRef Cancelar As Boolean, ByRef MensajesError As Hashtable, EliminacionManual As Integer) Handles Me.AntesGuardar
        Try
            Cancelar = True
            If gc.ItemsSource Is Nothing Then
                DevExpress.Xpf.Core.DXMessageBox.Show("No se ha seleccionado ningún recibo")
            Else
                ' Only the selected rows are billed, not the whole list.
                Dim recs As List(Of vf_recibosextendidos) = gc.ElementosSeleccionados.Cast(Of vf_recibosextendidos).ToList
                If recs.Count = 0 Then
                    DevExpress.Xpf.Core.DXMessageBox.Show("No se ha seleccionado ningún recibo")
                Else
                    If Not DevExpress.Xpf.Core.DXSplashScreen.IsActive Then DevExpress.Xpf.Core.DXSplashScreen.Show(Of SplashScreenJalberen)()
                    DevExpress.Xpf.Core.DXSplashScreen.SetState("Facturando Recibos ...")
                    Dim FechaFin As Date? = Nothing
                    ' The same end date as the search is passed on, so the receipts reloaded for
                    ' billing follow the same filter.
                    If teFechaFin.EditValue IsNot Nothing Then FechaFin = teFechaFin.EditValue
                    ucFacturacionRecibos.GeneraAsientoFacturacion(bd, recs, FechaFin)
                    gc.ItemsSource = Nothing
                End If
            End If
            If DevExpress.Xpf.Core.DXSplashScreen.IsActive Then DevExpress.Xpf.Core.DXSplashScreen.Close()
        Catch ex As Exception
            If DevExpress.Xpf.Core.DXSplashScreen.IsActive Then DevExpress.Xpf.Core.DXSplashScreen.Close()

            ErrorNoControladoAp(Me, ex)
            DevExpress.Xpf.Core.DXMessageBox.Show(ex.Message, "Error")
        End Try

    End Sub
    ''' <summary>
    ''' Books one entry, dated with today's database date, in the open fiscal year. Each company
    ''' code needs three accounts, 4400, 7050 and 4190 followed by the code, and any missing one is
    ''' created. Per company the entry gets a 4400 line with the summed totals, a 7050 line with the
    ''' summed commission, external surcharge and consortium commission, and a 4190 line with the
    ''' difference; the receipts are then marked as billed. Inverso swaps debit and credit on all
    ''' three lines.
    ''' </summary>
    Friend Shared Sub GeneraAsientoFacturacion(bd As gestionseltefenEntities, recs As List(Of vf_recibosextendidos), Optional FechaFin As Date? = Nothing, Optional Inverso As Boolean = False, Optional NombreProceso As String = "FACRECMYSQL")
        Dim FechaActual As Date = tsl5.bbdd.AhoraMysql(bd).Date
        ' The open year is one whose range contains today's date and that has no closing date;
        ' without one the method throws before anything is saved.
        Dim ejercicio As ejercicioscontables = (From x In bd.ejercicioscontables Where x.FechaInicio <= FechaActual And x.FechaFin >= FechaActual And x.FechaCierre.HasValue = False).FirstOrDefault
        If ejercicio Is Nothing Then Throw New Exception("No existe ningún ejercicio contable abierto para la fecha " & FechaActual.ToString)
        ' Groups are ordered by company code, so lines are written company by company in that
        ' order.
        Dim cias As IOrderedEnumerable(Of IGrouping(Of String, vf_recibosextendidos)) = recs.GroupBy(Function(x) x.CodigoCia).OrderBy(Function(x) x.First.CodigoCia)
        ' Existing accounts of the year with the three prefixes are loaded once; lookups below run
        ' in memory on this list, and created accounts are added to it so the line setup finds
        ' them.
        Dim ctas As List(Of cuentas) = (From x In bd.cuentas Where x.idEjercicio = ejercicio.idEjercicio And (x.NumeroCuenta.StartsWith("4400") Or x.NumeroCuenta.StartsWith("7050") Or x.NumeroCuenta.StartsWith("4190"))).ToList
        Dim cta4400 As String
        Dim cta7050 As String
        Dim cta4190 As String
        For Each g In cias
            cta4400 = "4400" + g.First.CodigoCia
            If ctas.Any(Function(x) x.NumeroCuenta = cta4400) = False Then
                ctas.Add(cuentas.CreaCuenta(bd, ejercicio.idEjercicio, cta4400, "RBOS A COBRAR " + g.First.Compania, ""))
            End If
            cta7050 = "7050" + g.First.CodigoCia
            If ctas.Any(Function(x) x.NumeroCuenta = cta7050) = False Then
                ctas.Add(cuentas.CreaCuenta(bd, ejercicio.idEjercicio, cta7050, "COMISIONES " + g.First.Compania, ""))
            End If
            cta4190 = "4190" + g.First.CodigoCia
            If ctas.Any(Function(x) x.NumeroCuenta = cta4190) = False Then
                ctas.Add(cuentas.CreaCuenta(bd, ejercicio.idEjercicio, cta4190, g.First.Compania, ""))
            End If

        Next
        Dim idSituacionExp As Integer = (From x In bd.enumeraciones Where x.Codigo = "TIPP.CIA").First.idEnumeracion
        Dim idSituacionForm As Integer = (From x In bd.enumeraciones Where x.Codigo = "TIPP.FAE").First.idEnumeracion
        Dim idSituacionFac As Integer = (From x In bd.enumeraciones Where x.Codigo = "SITR.1").First.idEnumeracion
        Dim idSituacionFirma As Integer = (From x In bd.enumeraciones Where x.Codigo = "SITR.FA").First.idEnumeracion
        ' The CONT.NUMGEN value is raised and saved at once; the same number is used at the end to
        ' select registrosactualizados rows by NumeroGeneracion.
        Dim e As enumeraciones = (From x In bd.enumeraciones Where x.Codigo = "CONT.NUMGEN").First
        Dim listconcps As List(Of conceptosapuntes) = bd.conceptosapuntes.ToList
        e.ValorNumerico1 += 1
        bd.SaveChanges()
        ' Loads recibos entities with the same filter as ObtieneRecibos, so most selected receipts
        ' are found in memory below instead of by one query each.
        Dim consulta As IQueryable(Of recibos) = From x In bd.recibos Where x.FechaFacturacion.HasValue = False AndAlso
                        x.idTipoPago <> idSituacionExp AndAlso
                        x.idTipoPago <> idSituacionForm AndAlso
                        (x.idSituacion.HasValue = False OrElse x.idSituacion <> idSituacionFac) AndAlso
                        x.TotalRecibo.Value <> 0
        If FechaFin IsNot Nothing Then consulta = From x In consulta Where x.FechaEfecto <= FechaFin
        Dim pn As List(Of recibos) = consulta.ToList
        ' One entry holds the lines of all companies; it is added to the context here and first
        ' saved inside the company loop.
        Dim ast As New asientos
        bd.asientos.AddObject(ast)
        With ast
            .Fecha = FechaActual
            .idEjercicio = ejercicio.idEjercicio
            .Tipo = tiposasientos.Normal
            .FechaIntroduccion = Now
            .idUsuario = Utilidades.dsc.idUsuario
        End With
        ' Example for one company with totals 120.50 and 79.50 and commission parts 20, 5 and 0:
        ' the 4400 line debits 200.00, the 7050 line credits 25.00 and the 4190 line credits
        ' 200.00 - 25.00 = 175.00, so debits equal credits. With Inverso the amounts stay the same
        ' but change sides.
        For Each g In cias
            Dim apunte As New apuntes
            With apunte
                .asientos = ast
                cta4400 = "4400" + g.First.CodigoCia
                .idCuenta = (From x In ctas Where x.NumeroCuenta = cta4400).First.idCuenta
                If Inverso Then
                    .Debe = 0
                    ' Sums are rounded to two decimals, halves away from zero.
                    .Haber = Math.Round(g.Sum(Function(x) x.TotalRecibo.Value), 2, MidpointRounding.AwayFromZero)
                Else
                    .Haber = 0
                    .Debe = Math.Round(g.Sum(Function(x) x.TotalRecibo.Value), 2, MidpointRounding.AwayFromZero)
                End If
                .Concepto = g.First.Compania
                .idConcepto = (From x In listconcps Where x.Codigo = "001").First.idConcepto
            End With
            ast.apuntes.Add(apunte)
            Dim apuntedh As New apuntes
            With apuntedh
                .asientos = ast
                cta7050 = "7050" + g.First.CodigoCia
                .idCuenta = (From x In ctas Where x.NumeroCuenta = cta7050).First.idCuenta
                If Inverso Then
                    .Debe = Math.Round(g.Sum(Function(x) x.ComisionReciboPrimaNeta.Value) + g.Sum(Function(x) x.SeltefenRecargoExterno.Value) + g.Sum(Function(x) x.SeltefenComisionConsorcio.Value), 2, MidpointRounding.AwayFromZero)
                    .Haber = 0
                Else
                    .Haber = Math.Round(g.Sum(Function(x) x.ComisionReciboPrimaNeta.Value) + g.Sum(Function(x) x.SeltefenRecargoExterno.Value) + g.Sum(Function(x) x.SeltefenComisionConsorcio.Value), 2, MidpointRounding.AwayFromZero)
                    .Debe = 0
                End If
                .Concepto = g.First.Compania
                .idConcepto = (From x In listconcps Where x.Codigo = "002").First.idConcepto
            End With
            ast.apuntes.Add(apuntedh)
            Dim apuntetot As New apuntes
            With apuntetot
                .asientos = ast
                cta4190 = "4190" + g.First.CodigoCia
                .idCuenta = (From x In ctas Where x.NumeroCuenta = cta4190).First.idCuenta
                If Inverso Then
                    ' The 4190 amount is the difference of the two already rounded lines, so each
                    ' company's three lines balance.
                    .Debe = Math.Round(apunte.Haber - apuntedh.Debe, 2, MidpointRounding.AwayFromZero)
                    .Haber = 0
                Else
                    .Haber = Math.Round(apunte.Debe - apuntedh.Haber, 2, MidpointRounding.AwayFromZero)
                    .Debe = 0
                End If
                .Concepto = g.First.Compania
                .idConcepto = (From x In listconcps Where x.Codigo = "001").First.idConcepto
            End With
            ast.apuntes.Add(apuntetot)
            ' Recomputed after every company; after the last one it is the sum of debits over all
            ' lines of the entry.
            ast.Importe = ast.apuntes.Sum(Function(x) x.Debe)
            ' Saving here gives the entry its idAsiento, which is written to the receipts just
            ' below.
            bd.SaveChanges()
            Dim Horafin As Date = tsl5.bbdd.AhoraMysql(bd)
            For Each r In g
                ' A receipt missing from the preloaded list did not match the filter when it was
                ' loaded, and is fetched by its own query.
                Dim pnr As recibos = pn.FirstOrDefault(Function(x) x.idRecibo = r.idRecibo)
                If pnr Is Nothing Then pnr = (From x In bd.recibos Where x.idRecibo = r.idRecibo).First
                ' Each receipt gets today's date, the SITR.FA situation and the entry id, and the
                ' company's changes are saved before the next group starts.
                pnr.FechaFacturacion = Date.Today
                pnr.idSituacion = idSituacionFirma


                pnr.idAsientoFacturacion = ast.idAsiento
            Next
            bd.SaveChanges()
        Next
        ' Runs as a direct SQL command after all companies, filling FechaCreacion with the
        ' database time on rows tagged with the number raised above that still have none.
        bd.ExecuteStoreCommand("UPDATE registrosactualizados  SET FechaCreacion=Now() where FechaCreacion Is null and NumeroGeneracion=" + e.ValorNumerico1.ToString + ";")
    End Sub
End Class
