' A WPF user control for editing one bank reconciliation. It lists the ledger entries of a box's
' accounting account and that box's bank movements for a chosen period, lets the user tick items
' as reconciled, and keeps running totals of the ticked items. ObtieneBD creates the context kept
' in bd, which every query here then uses, so it must run before EstableceDCPrincipal.
' EstableceDCPrincipal builds a new record or loads the one given by _idConciliacion, then fills
' both grids. Changing the year, month or box recomputes the period and refills them. Automatic
' reconciliation and the totals read the grid lists back by casting ItemsSource.
Imports bdGestionSeltefen
Imports DevExpress.Xpf.Grid
Imports DevExpress.Xpf.Editors
Imports tsWPF
Imports DevExpress.Xpf.Bars
Imports System.ComponentModel
Imports System.Windows.Data
Imports DevExpress.Xpf.Docking
Imports DevExpress.Xpf.Core
Imports System.Data.Entity

Public Class ucConciliacionBancaria
    Inherits tsUserControl

    ''' <summary>
    ''' Context shared by every query in the control; it is assigned only in ObtieneBD.
    ''' </summary>
    Dim bd As gestionseltefenEntities
    ''' <summary>
    ''' Id of the record to load. Nothing means a new record. It is set by the constructor, cleared
    ''' when a new record is forced, and set again after a save.
    ''' </summary>
    Friend _idConciliacion As Integer?


    ''' <summary>
    ''' Only boxes with an IBAN are offered. The grids are filled only if the record already has
    ''' FechaInicio, so a new record shows no rows until a year is entered.
    ''' </summary>
    Public Overrides Function EstableceDCPrincipal(Optional Background As Boolean = False, Optional FuerzaNuevo As Boolean = False, Optional Refrescar As Boolean = False) As Comun.EstadosAplicacion
        Dim listaCajas = bd.cajas.Where(Function(x) x.IBAN IsNot Nothing).ToList
        cbCaja.ItemsSource = listaCajas
        Dim ra As conciliacionesbancarias
        ' Builds a new record when the state is Nuevo, no id is held, or FuerzaNuevo is passed;
        ' otherwise it loads the stored id, and First throws if no row has that id.
        If Me.Estado = Comun.EstadosAplicacion.Nuevo Or Not _idConciliacion.HasValue Or FuerzaNuevo Then
            ra = New conciliacionesbancarias
            Me.DataContext = ra
            ra.FechaConciliacion = Now
            ' The default box is the first one with an IBAN. First throws when no box has one.
            ra.idCaja = listaCajas.First(Function(x) x.IBAN IsNot Nothing).idCaja
            ' Dropping the id makes later refreshes keep producing new records until a save stores
            ' the real id.
            _idConciliacion = Nothing
            EstableceDCPrincipal = Comun.EstadosAplicacion.Nuevo
        Else
            ra = bd.conciliacionesbancarias.First(Function(x) x.idconciliacion = _idConciliacion.Value)
            EstableceDCPrincipal = Comun.EstadosAplicacion.Edicion
        End If
        Me.DataContext = ra
        ObtieneExtractosYApuntes(ra)

    End Function


    Public Overrides Function ObtieneBD() As Object
        bd = gestionseltefenEntities.NuevoContexto(False, False, True, Nothing, True, Nothing)
        Return bd
    End Function
    Public Overrides ReadOnly Property NombreTablaBase As String
        Get
            Return "conciliacionesbancarias"
        End Get
    End Property
    Public Overrides ReadOnly Property idRegistroAplicacionActual As String
        Get
            ' Key of the open record, for example "ConciliacionBancaria.15" when editing record
            ' 15.
            If Me.Estado = Comun.EstadosAplicacion.Nuevo Then Return "ConciliacionBancaria.Nuevo" Else Return "ConciliacionBancaria." & DirectCast(Me.DataContext, bdGestionSeltefen.conciliacionesbancarias).idconciliacion.ToString
        End Get
    End Property
    Public Overrides ReadOnly Property DescripcionRegistro As String
        Get
            Return "Conciliación Bancaria"
        End Get
    End Property
    Sub New()
        ' Delegates with Nothing, so the control opens a new reconciliation.
        Me.New(Nothing)
    End Sub

    Sub New(Optional idConciliacion As Integer? = Nothing)
        MyBase.New()

        ' Llamada necesaria para el diseñador.
        InitializeComponent()
        ' Kept for EstableceDCPrincipal, which uses it to decide between loading and creating.
        _idConciliacion = idConciliacion
        ' Agregue cualquier inicialización después de la llamada a InitializeComponent().

    End Sub

    ''' <summary>
    ''' Offers a single action, id 1, and preselects it; EjecutarAccion maps id 1 to automatic
    ''' reconciliation.
    ''' </summary>
    Public Overrides Sub EstableceDataContextSecundarios(Optional Background As Boolean = False)
        Dim acciones As New List(Of Accion)
        acciones.Add(New Accion With {.idAccion = 1, .Descripcion = "CONCILIACIÓN AUTOMÁTICA"})
        ContenedorAplicacion.cbAcciones.ItemsSource = acciones
        If acciones.Count > 0 Then
            ContenedorAplicacion.beAcciones.EditValue = acciones.First.idAccion
        End If

    End Sub

    Public Overrides Sub EstableceTitulo()
        If Estado = Comun.EstadosAplicacion.Edicion Then
            Dim ra As bdGestionSeltefen.conciliacionesbancarias = DataContext
            ' In edition mode the caption and tag carry the record id; otherwise fixed "Nueva"
            ' texts are used.
            docpanel.Caption = "Conciliación Bancaria " & ra.idconciliacion.ToString
            docpanel.Tag = "Conciliacion Bancaria." & ra.idconciliacion.ToString
        Else
            docpanel.Caption = "Conciliación Bancaria Nueva"
            docpanel.Tag = "Conciliacion Bancaria.Nueva"
        End If
    End Sub


    Public Overrides Function ObtienePermisos() As tsWPF.Permisos

        ' Permissions come from the "AP.CONTABILIDAD" entry for the current user.
        ObtienePermisos = bdGestionSeltefen.Utilidades.ObtienePermisos(bd, "AP.CONTABILIDAD", bdGestionSeltefen.Utilidades.dsc.idUsuario)


    End Function

    Public Overrides Sub Cargado()
        Tipo_ucControlBusqueda = GetType(ucExtractosBancarios)
        ' The month-name list set here is also looked up by index in CampoActualizado to turn the
        ' chosen month into a number.
        cbMes.ItemsSource = tsl5.Utilidades.Meses()
    End Sub
    ''' <summary>
    ''' Loads both lists for the record's FechaInicio–FechaFin period and does nothing while
    ''' FechaInicio is unset. Any error closes the splash screen, is reported, and leaves the grids
    ''' as they were.
    ''' </summary>
    Private Sub ObtieneExtractosYApuntes(ra As conciliacionesbancarias)
        Try
            If ra.FechaInicio.HasValue Then

                If Not DXSplashScreen.IsActive Then DXSplashScreen.Show(Of SplashScreenJalberen)(WindowStartupLocation.CenterScreen)
                DXSplashScreen.SetState("Obteniendo Movimientos Bancarios y apuntes, por favor espere ...")
                ' Ledger entries are matched through the box's accounting account number. First
                ' throws if idCaja names no box.
                Dim cuenta = bd.cajas.First(Function(x) x.idCaja = ra.idCaja).CuentaContable
                ' An entry qualifies if it is unreconciled and dated up to FechaFin, so older
                ' pending items carry forward; if it is dated inside the period; or if it already
                ' belongs to this reconciliation.
                Dim apuntes = bd.apuntes.Include(Function(x) x.conciliacionesbancarias).Include(Function(x) x.asientos).Where(Function(x) x.cuentas.NumeroCuenta = cuenta And (((x.idConciliacion Is Nothing And x.asientos.Fecha <= ra.FechaFin) Or (x.asientos.Fecha >= ra.FechaInicio And x.asientos.Fecha <= ra.FechaFin)) Or x.idConciliacion = ra.idconciliacion)).ToList
                ' Same rule as for entries, but a movement qualifies when either its operation
                ' date or its value date meets it.
                Dim movimientos = bd.movimientosbancarios.Include(Function(x) x.conciliacionesbancarias).Where(Function(x) x.extractosbancarios.idCaja = ra.idCaja And (((x.idConciliacion Is Nothing And x.FechaOperacion <= ra.FechaFin) Or (x.FechaOperacion >= ra.FechaInicio And x.FechaOperacion <= ra.FechaFin) Or (x.idConciliacion Is Nothing And x.FechaValor <= ra.FechaFin) Or (x.FechaValor >= ra.FechaInicio And x.FechaValor <= ra.FechaFin)) Or x.idConciliacion = ra.idconciliacion)).ToList
                ' Each loaded row is pointed at the current record through ConciliacionActual_TMP.
                For Each ap In apuntes
                    ap.ConciliacionActual_TMP = ra
                Next
                For Each movimiento In movimientos
                    movimiento.ConciliacionActual_TMP = ra
                Next
                gcApuntes.ItemsSource = apuntes
                gcMovimientos.ItemsSource = movimientos
            End If

        Catch ex As Exception
            ' The splash screen is closed before the error box so the box is not hidden behind it.
            If DXSplashScreen.IsActive Then DXSplashScreen.Close()
            ErrorNoControladoAp(Me, ex)
            DXMessageBox.Show(ex.Message, "Error")
        Finally
            If DXSplashScreen.IsActive() Then
                DXSplashScreen.Close()
            End If
        End Try
    End Sub


    Private Sub ucConciliacionBancaria_CampoActualizado(sender As Object, e As DataTransferEventArgs) Handles Me.CampoActualizado
        Dim pr As PropiedadesTS = sender.parent.propiedadests
        If pr IsNot Nothing Then
            Dim ra As conciliacionesbancarias = DataContext
            Select Case pr.NombreCampo.ToLower
                ' A change to year, month or box reloads both lists, for the period they give: the month chosen of
                ' the year, or the whole year while no month is chosen.
                Case "año", "mes", "idcaja"
                    ' IndexOf gives -1 for an unknown or missing month ("" is used for Nothing),
                    ' so mes becomes 0 and the whole year is taken. With year Y and the third
                    ' month name, the period runs from 1 March to 31 March of Y.
                    Dim año As Integer, mes = tsl5.Utilidades.Meses().IndexOf(If(ra.Mes, "")) + 1
                    ' A year that is not a positive number leaves the old dates untouched, but the
                    ' lists are still reloaded with them.
                    If Integer.TryParse(ra.Año, año) AndAlso año > 0 Then
                        ra.FechaInicio = New Date(año, Math.Max(mes, 1), 1)
                        ra.FechaFin = If(mes > 0, ra.FechaInicio.Value.AddMonths(1), ra.FechaInicio.Value.AddYears(1)).AddDays(-1)
                    End If
                    ObtieneExtractosYApuntes(ra)
            End Select
        End If
    End Sub

    ''' <summary>
    ''' Groups unticked entries by Saldo and unticked movements by Importe. An entry group is
    ''' matched with the first movement group that has the same count and the same sum, which for
    ''' equal-amount groups means the same amount. For example, three entries of 50 match three
    ''' movements of 50, but two entries of 50 against three movements of 50 stay unticked. The
    ''' count shown to the user counts entries only.
    ''' </summary>
    Private Sub ConciliacionAutomatica()


        Try
            If Not DXSplashScreen.IsActive Then DXSplashScreen.Show(Of SplashScreenJalberen)(WindowStartupLocation.CenterScreen)
            DXSplashScreen.SetState("Conciliando automáticamente movimientos bancarios y apuntes, por favor espere ...")

            Dim apuntes = DirectCast(gcApuntes.ItemsSource, List(Of apuntes))
            Dim movimientos = DirectCast(gcMovimientos.ItemsSource, List(Of movimientosbancarios))
            Dim grApuntes = apuntes.Where(Function(x) x.Conciliado = False).GroupBy(Function(x) x.Saldo)
            ' The grouping is deferred, so each FirstOrDefault below regroups the list as it
            ' stands at that moment, leaving out movements already ticked.
            Dim grMovimientos = movimientos.Where(Function(x) x.Conciliado = False).GroupBy(Function(x) x.Importe)
            Dim nc As Integer = 0
            For Each ga In grApuntes
                Dim movimientosCoincidentes = grMovimientos.FirstOrDefault(Function(x) x.Count = ga.Count And x.Sum(Function(y) y.Importe) = ga.Sum(Function(z) z.Saldo))
                If movimientosCoincidentes IsNot Nothing Then
                    nc += ga.Count
                    For Each m In movimientosCoincidentes
                        m.Conciliado = True
                    Next
                    For Each a In ga
                        a.Conciliado = True
                    Next

                End If
            Next
            ' Ticks made in code do not pass through the grid events, so both totals are
            ' recomputed here.
            CalculaTotalesApuntes()
            CalculaTotalesMovimientos()
            If DXSplashScreen.IsActive Then DXSplashScreen.Close()
            DXMessageBox.Show("Se han conciliado " & nc.ToString & " apuntes y movimientos bancarios", "Conciliación Automática")



        Catch ex As Exception
            If DXSplashScreen.IsActive Then DXSplashScreen.Close()
            ErrorNoControladoAp(Me, ex)
            DXMessageBox.Show(ex.Message, "Error")
        Finally
            If DXSplashScreen.IsActive() Then
                DXSplashScreen.Close()
            End If
        End Try
    End Sub
    Private Sub ucConciliacionBancaria_EjecutarAccion(sender As Object, e As ItemClickEventArgs, idAccion As Integer) Handles Me.EjecutarAccion
        Select Case idAccion
            Case 1
                ConciliacionAutomatica()
        End Select
    End Sub

    Private Sub tvApuntes_ValidateRow(sender As Object, e As GridRowValidationEventArgs) Handles tvApuntes.ValidateRow
        CalculaTotalesApuntes()
    End Sub
    Private Sub CalculaTotalesApuntes()
        Dim ra As conciliacionesbancarias = DataContext
        Dim apuntes As List(Of apuntes) = gcApuntes.ItemsSource

        ' Sums Saldo over ticked entries; with nothing ticked the total is 0.
        ra.TotalApuntes = (From a In apuntes Where a.Conciliado Select a.Saldo).Sum

    End Sub
    Private Sub CalculaTotalesMovimientos()
        Dim ra As conciliacionesbancarias = DataContext
        Dim apuntes As List(Of movimientosbancarios) = gcMovimientos.ItemsSource

        ra.TotalMovimientosBancarios = (From a In apuntes Where CBool(a.Conciliado) Select a.Importe).Sum


    End Sub

    Private Sub tvApuntes_CellValueChanging(sender As Object, e As CellValueChangedEventArgs) Handles tvApuntes.CellValueChanging
        ' Pushes the edited cell value into the row first, so the total that follows sees the new
        ' tick.
        tvApuntes.CommitEditing()
        CalculaTotalesApuntes()
    End Sub

    Private Sub tvMovimientos_CellValueChanging(sender As Object, e As CellValueChangedEventArgs) Handles tvMovimientos.CellValueChanging
        tvMovimientos.CommitEditing()
        CalculaTotalesMovimientos()
    End Sub

    ''' <summary>
    ''' A year outside 2019–2100 throws, and the throw becomes an ErrorValidacion keyed "validando-"
    ''' plus the field name. The same key is removed at the start of the next validation, and an
    ''' empty value passes.
    ''' </summary>
    Private Sub ap_ValidarControl(sender As Object, e As ValidationEventArgs, ByRef ev As ErrorValidacion, ByRef ValorOriginalCambiado As Object) Handles Me.ValidarControl
        Dim pr As PropiedadesTS = sender.parent.propiedadests
        Try
            If pr IsNot Nothing Then
                ErroresValidacion.EliminaError("validando-" & pr.NombreCampo)
                Dim ap As conciliacionesbancarias = DataContext
                Select Case pr.NombreCampo.ToLower
                    Case "año"
                        If Not e.Value Is Nothing Then
                            Dim v As Integer = e.Value
                            If v < 2019 Or v > 2100 Then
                                Throw New Exception("Valor del año incorrecto")
                            End If
                        End If

                End Select
            End If
        Catch ex As Exception
            Dim l As String = "validando-"
            If pr IsNot Nothing Then l = l & pr.NombreCampo
            ev = New ErrorValidacion(l, sender, ex.Message, ex, DevExpress.XtraEditors.DXErrorProvider.ErrorType.Critical)
            e.IsValid = False
        End Try

    End Sub

    ''' <summary>
    ''' Rows with a non-empty ConciliadoEn cannot have their Conciliado cell edited.
    ''' </summary>
    Private Sub tvMovimientos_ShowingEditor(sender As Object, e As ShowingEditorEventArgs)
        Dim mv As movimientosbancarios = gcMovimientos.GetRow(e.RowHandle)
        If e.Column.FieldName.ToLower = "conciliado" Then
            If mv.ConciliadoEn <> "" Then
                e.Cancel = True
                e.Handled = True
            End If

        End If
    End Sub

    Private Sub tvApuntes_ShowingEditor(sender As Object, e As ShowingEditorEventArgs)
        Dim mv As apuntes = gcApuntes.GetRow(e.RowHandle)
        If e.Column.FieldName.ToLower = "conciliado" Then
            If mv.ConciliadoEn <> "" Then
                e.Cancel = True
                e.Handled = True
            End If

        End If
    End Sub

    Private Sub ucConciliacionBancaria_Enlazar(Celda As EditGridCellData, Defecto As Boolean) Handles Me.Enlazar
        ' Opens, in a new control, the reconciliation that the current row belongs to; Case Else
        ' covers the movements grid.
        Select Case Celda.View.Name.ToLower
            Case "tvapuntes"
                Dim a As apuntes = gcApuntes.CurrentItem
                Dim idCon As Integer = a.conciliacionesbancarias.idconciliacion
                AbrirAp(New ucConciliacionBancaria(idCon), OtrosParametros)
            Case Else
                Dim m As movimientosbancarios = gcMovimientos.CurrentItem
                Dim idCon As Integer = m.conciliacionesbancarias.idconciliacion
                AbrirAp(New ucConciliacionBancaria(idCon), OtrosParametros)

        End Select
    End Sub
    ' Keeps the saved record's id, so a refresh reloads it, a new one included.
    Private Sub ucConciliacionBancaria_GuardaId(sender As Object, e As DevExpress.Xpf.Bars.ItemClickEventArgs, OpcionGuardado As Integer) Handles Me.DespuesGuardar
        _idConciliacion = CType(DataContext, conciliacionesbancarias).idconciliacion
    End Sub
End Class
