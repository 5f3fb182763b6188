' WPF editor for one cash box record: it loads or creates the record, lists the box's cash
' movements in a grid filtered by date range and closed status, and offers a close-box action.
' ObtieneBD creates the entity context held in bd, and every query and save here uses it, so it
' has to run before the record is loaded. EstableceDCPrincipal sets the record as DataContext and
' then fills the grid through ObtieneMovimientos. The filter editors and the close action call
' ObtieneMovimientos again to refresh the grid. After a save, the record's id is kept in _idCaja
' so later loads find it.
Imports bdGestionSeltefen
Imports tsWPF
Imports bdGestionSeltefen.Utilidades
Imports tsl5
Imports bdGestionSeltefen.Enums
Imports System.Windows
Imports System.Data.Entity
Imports DevExpress.Xpf.Grid
Public Class ucCaja
    Private bd As gestionseltefenEntities
    ''' <summary>
    ''' Id of the record to load; Nothing makes the next load create a new record instead.
    ''' </summary>
    Friend _idCaja As Integer?
    Public Overrides Function EstableceDCPrincipal(Optional Background As Boolean = False, Optional FuerzaNuevo As Boolean = False, Optional Refrescar As Boolean = False) As Comun.EstadosAplicacion
        Dim rt As Comun.EstadosAplicacion
        Dim mRegistro As cajas
        ' A new empty record is used when creating, when no id is known, or when FuerzaNuevo asks
        ' for it. Otherwise the stored id is loaded, and First throws if no row has that id.
        If (Estado = Comun.EstadosAplicacion.CreacionNuevo OrElse Not _idCaja.HasValue) Or FuerzaNuevo Then
            mRegistro = New cajas
            DataContext = mRegistro
            _idCaja = Nothing
            rt = Comun.EstadosAplicacion.CreacionNuevo
        Else
            mRegistro = bd.cajas.First(Function(x) x.idCaja = _idCaja.Value)
            rt = Comun.EstadosAplicacion.Normal
        End If
        DataContext = mRegistro
        ObtieneMovimientos()
        ' The list holds a single action with id 1, which is preselected; that id is the one
        ' handled by the Case in ucCaja_EjecutarAccion.
        Dim acciones As New List(Of tsWPF.Accion)
        acciones.Add(New Accion With {.idAccion = 1, .Descripcion = "CERRAR CAJA"})
        ContenedorAplicacion.cbAcciones.ItemsSource = acciones
        ContenedorAplicacion.beAcciones.EditValue = acciones.First.idAccion
        Return rt
    End Function

    Private Sub ObtieneMovimientos()
        If DataContext IsNot Nothing Then
            Dim mRegistro As cajas = DataContext
            ' The base query takes this box's movements with their closing movement loaded. The
            ' filters below only narrow it, and nothing runs until the single ToList at the end.
            Dim f As IQueryable(Of movimientoscaja) = bd.movimientoscaja.Include(Function(x) x.movimientoscaja2).Where(Function(x) x.idCaja = mRegistro.idCaja)
            Dim fd As Date? = teFechaInicial.EditValue
            ' When unchecked, only open movements are shown, those with no closing movement.
            If Not cbIncluirCerrados.IsChecked Then
                f = f.Where(Function(x) x.idMovimientoCierre Is Nothing)
            End If
            If fd IsNot Nothing Then
                f = f.Where(Function(x) x.Fecha >= fd.Value)
            End If
            Dim ff As Date? = teFechaFinal.EditValue
            If ff IsNot Nothing Then
                ' The end date is made exclusive by moving it to the next midnight. A final date
                ' of day D gives Fecha < D+1 at 00:00, so every movement during D is kept,
                ' whatever its time.
                ff = ff.Value.AddDays(1)
                f = f.Where(Function(x) x.Fecha < ff.Value)
            End If
            ' The received invoice and its entity are included for the grid columns, and rows are
            ' ordered oldest first.
            gcMovimientos.ItemsSource = f.Include(Function(x) x.facturasrecibidas.entidades).OrderBy(Function(x) x.Fecha).ToList
        Else
            gcMovimientos.ItemsSource = Nothing
        End If
    End Sub
    Public Overrides Function ObtieneBD() As Object
        bd = gestionseltefenEntities.NuevoContexto(False, False, True, Nothing, True, Nothing)
        Return bd
    End Function
    Public Overrides ReadOnly Property NombreTablaBase As String
        Get
            Return "cajas"
        End Get
    End Property

    Public Overrides ReadOnly Property idRegistroAplicacionActual As String
        Get
            ' The key is "Caja.Nuevo" or "Caja.<id>", the same format EstableceTitulo puts in
            ' docpanel.Tag.
            If Estado = Comun.EstadosAplicacion.CreacionNuevo Then
                Return "Caja.Nuevo"
            Else
                Return "Caja." & CType(DataContext, cajas).idCaja.ToString()
            End If
        End Get
    End Property

    Public Overrides ReadOnly Property DescripcionRegistro As String
        Get
            Return "Caja"
        End Get
    End Property

    Public Sub New(Optional idCaja As Integer? = Nothing)
        InitializeComponent()
        _idCaja = idCaja
    End Sub


    Public Overrides Sub EstableceDataContextSecundarios(Optional Background As Boolean = False)
        cbTipo.ItemsSource = DescripcionValor.EnumADescripcionValor(GetType(TipoCajaEnum), Nothing)
    End Sub

    Public Overrides Sub EstableceTitulo()
        If Estado = Comun.EstadosAplicacion.Normal Then
            Dim mRegistro As cajas = DataContext
            docpanel.Caption = "Caja " & mRegistro.Descripcion
            docpanel.Tag = "Caja." & mRegistro.idCaja.ToString()
        Else
            docpanel.Caption = "Caja Nuevo"
            docpanel.Tag = "Caja.Nuevo"
        End If
    End Sub

    Public Overrides Function ObtienePermisos() As tsWPF.Permisos
        ' Permissions come from the "AP.ADMINISTRATIVOS" entry for the current user.
        Return Utilidades.ObtienePermisos(bd, "AP.ADMINISTRATIVOS", dsc.idUsuario)
    End Function

    Public Overrides Sub Cargado()
        Tipo_ucControlBusqueda = GetType(ucCajas)
    End Sub

    Private Sub TeFechaFinal_EditValueChanged(sender As Object, e As DevExpress.Xpf.Editors.EditValueChangedEventArgs)
        ObtieneMovimientos()
    End Sub

    Private Sub CbIncluirCerrados_EditValueChanged(sender As Object, e As DevExpress.Xpf.Editors.EditValueChangedEventArgs)

        ' An empty date range defaults to the last 30 days through today before the grid reloads.
        If teFechaInicial.EditValue Is Nothing Then
            teFechaInicial.EditValue = Now.AddDays(-30).Date
        End If
        Dim ff As Date? = teFechaFinal.EditValue
        If ff Is Nothing Then
            teFechaFinal.EditValue = Now.Date
        End If
        ObtieneMovimientos()
    End Sub

    Private Sub TeFechaInicial_EditValueChanged(sender As Object, e As DevExpress.Xpf.Editors.EditValueChangedEventArgs)
        ObtieneMovimientos()
    End Sub


    ''' <summary>
    ''' Only the document-reference column of a purchase movement opens anything, namely the
    ''' received invoice it points to; other movement types do nothing.
    ''' </summary>
    Private Sub ucCaja_Enlazar(Celda As EditGridCellData, Defecto As Boolean) Handles Me.Enlazar
        Select Case Celda.Column.FieldName.ToLower
            Case "referenciadocumento"
                Dim mRegistro As movimientoscaja = gcMovimientos.CurrentItem
                Dim tipom As TipoMovimientoEnum = mRegistro.Tipo
                Select Case tipom
                    Case TipoMovimientoEnum.Compra
                        FuncionesDinamicas.AbrirAp(New ucFacturaRecibida(mRegistro.idFacturaRecibida), OtrosParametros)
                End Select
        End Select
    End Sub

    Private Sub ucCaja_EjecutarAccion(sender As Object, e As DevExpress.Xpf.Bars.ItemClickEventArgs, idAccion As Integer) Handles Me.EjecutarAccion
        Select Case idAccion
            Case 1 'CERRAR CAJA
                Dim mRegistro As cajas = DataContext
                If DevExpress.Xpf.Core.DXMessageBox.Show("¿Está seguro de querer cerrar la caja " & mRegistro.Descripcion & "?", "Atención", MessageBoxButton.YesNo) = MessageBoxResult.Yes Then
                    ' The box's open movements are closed by a closing movement (Cierre) that carries their balance on, open.
                    Dim abiertos = bd.movimientoscaja.Where(Function(x) x.idCaja = mRegistro.idCaja AndAlso x.idMovimientoCierre Is Nothing).ToList
                    ' Importe is the sum of the open amounts, 0 when there are none; for example,
                    ' open movements of +100 and -30 give 70. Fecha comes from the database clock
                    ' helper, and FechaCreacion copies it.
                    Dim cierre As New movimientoscaja With {.idCaja = mRegistro.idCaja, .Tipo = TipoMovimientoEnum.Cierre, .Fecha = bbdd.AhoraMysql(bd), .idUsuario = dsc.idUsuario,
                        .Importe = abiertos.Sum(Function(x) x.Importe), .Observaciones = "CIERRE DE CAJA " & mRegistro.Descripcion}
                    cierre.FechaCreacion = cierre.Fecha.Value
                    bd.movimientoscaja.AddObject(cierre)
                    abiertos.ForEach(Sub(x) x.movimientoscaja2 = cierre)
                    ' A single SaveChanges writes the new movement and all the links together; the
                    ' grid is reloaded afterwards.
                    bd.SaveChanges()
                    ObtieneMovimientos()
                End If
        End Select
    End Sub
    ' Keeps the saved record's id, so a refresh reloads it, a new one included.
    Private Sub ucCaja_GuardaId(sender As Object, e As DevExpress.Xpf.Bars.ItemClickEventArgs, OpcionGuardado As Integer) Handles Me.DespuesGuardar
        _idCaja = CType(DataContext, cajas).idCaja
    End Sub
End Class
