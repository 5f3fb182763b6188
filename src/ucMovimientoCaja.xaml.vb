' Edits one cash-box movement record as a tsUserControl screen, either creating a new one or
' loading a stored one by id. ObtieneBD creates the entity context kept in bd, which the loading,
' lookup, permission and printing steps all read, so it must run before them. EstableceDCPrincipal
' chooses between a new and a stored record from Estado, _idMovimiento and FuerzaNuevo, and sets
' the DataContext that the title, record id, validation, printing and link handlers cast back to
' movimientoscaja. After a save the id is kept so later loads read the stored row.
Imports tsWPF
Imports DevExpress.Xpf
Imports DevExpress.Xpf.LayoutControl
Imports DevExpress.Xpf.Docking
Imports DevExpress.Xpf.Ribbon
Imports tsl5.bbdd
Imports tsl5.Extensiones
Imports bdGestionSeltefen

Public Class ucMovimientoCaja
    Inherits tsUserControl
    ''' <summary>
    ''' Entity context, assigned only in ObtieneBD; it stays Nothing until that method has run.
    ''' </summary>
    Dim bd As gestionseltefenEntities
    ''' <summary>
    ''' Id of the record to load; Nothing means a new record is built instead.
    ''' </summary>
    Friend _idMovimiento As Integer?


    Public Overrides Function EstableceDCPrincipal(Optional Background As Boolean = False, Optional FuerzaNuevo As Boolean = False, Optional Refrescar As Boolean = False) As Comun.EstadosAplicacion
        Dim mc As movimientoscaja
        ' Or evaluates every operand. A new record is built when the state is Nuevo, when there is
        ' no id, or when FuerzaNuevo is set.
        If (Estado = Comun.EstadosAplicacion.Nuevo Or Not _idMovimiento.HasValue) Or FuerzaNuevo Then
            mc = New movimientoscaja
            mc.Tipo = TipoMovimientoEnum.Traspaso
            DataContext = mc
            _idMovimiento = Nothing
            ' First throws if no user row matches the session's idUsuario.
            mc.usuarios = (From x In bd.usuarios Where x.idUsuario = Utilidades.dsc.idUsuario).First
            mc.FechaCreacion = tsl5.bbdd.AhoraMysql(bd)
            mc.Fecha = mc.FechaCreacion
            ' A default cash box is chosen only when exactly one has no FechaBaja. With two active
            ' boxes, idCaja is left unset for the user to pick.
            If (From x In bd.cajas Where x.FechaBaja Is Nothing).Count = 1 Then
                mc.idCaja = (From x In bd.cajas Where x.FechaBaja Is Nothing).First.idCaja
            End If
            EstableceDCPrincipal = Comun.EstadosAplicacion.Nuevo
        Else
            ' First throws if no movement has this id.
            mc = (From x In bd.movimientoscaja Where x.idMovimiento = _idMovimiento).First
            EstableceDCPrincipal = Comun.EstadosAplicacion.Modificando
        End If
        DataContext = mc
    End Function

    Sub New(Optional idMovimiento As Integer? = Nothing)
        ' Llamada necesaria para el diseñador.
        InitializeComponent()
        _idMovimiento = idMovimiento

        ' Agregue cualquier inicialización después de la llamada a InitializeComponent().
    End Sub

    Public Overrides Function ObtieneBD() As Object
        bd = bdGestionSeltefen.gestionseltefenEntities.NuevoContexto(False, False, True, Nothing, True, Nothing)
        ObtieneBD = bd
    End Function

    Public Overrides ReadOnly Property NombreTablaBase As String
        Get
            NombreTablaBase = "movimientoscaja"
        End Get
    End Property

    Public Overrides Sub EstableceDataContextSecundarios(Optional Background As Boolean = False)

        ' Fills the type combo with description/value pairs built from TipoMovimientoEnum.
        cbTipo.ItemsSource = tsl5.DescripcionValor.EnumADescripcionValor(GetType(TipoMovimientoEnum), Nothing)

        cbCaja.ItemsSource = bd.cajas.ToList


        ' Only one template is offered, with id 0; ImprimirPlantilla handles Case 0 as this
        ' receipt.
        Dim plantillas As New List(Of Plantilla)
        plantillas.Add(New Plantilla With {.idPlantilla = 0, .Descripcion = "RECIBO"})

        ContenedorAplicacion.cbPlantillaAImprimir.ItemsSource = plantillas
        If plantillas.Count > 0 Then
            ContenedorAplicacion.bePlantilla.EditValue = plantillas.First.idPlantilla
        End If
    End Sub

    ''' <summary>
    ''' Builds a key such as "MovimientosCaja.42" for movement 42, or "MovimientosCaja.Nuevo" while
    ''' new.
    ''' </summary>
    Public Overrides ReadOnly Property idRegistroAplicacionActual As String
        Get
            If Estado = Comun.EstadosAplicacion.Nuevo Then
                idRegistroAplicacionActual = "MovimientosCaja.Nuevo"
            Else
                Dim mc As movimientoscaja = DataContext
                idRegistroAplicacionActual = "MovimientosCaja." & mc.idMovimiento.ToString
            End If
        End Get
    End Property

    Public Overrides Sub EstableceTitulo()
        If Estado = Comun.EstadosAplicacion.Modificando Then
            Dim md As movimientoscaja
            md = DataContext
            docpanel.Caption = "Movimiento Caja " & md.idMovimiento.ToString
            docpanel.Tag = "MovimientoCaja." & md.idMovimiento.ToString
        Else
            docpanel.Caption = "Movimiento Caja Nuevo"
            docpanel.Tag = "MovimientoCaja.Nuevo"
        End If
    End Sub
    Public Overrides Function ObtienePermisos() As tsWPF.Permisos
        ' Takes the current user's permissions for "AP.ADMINISTRATIVOS", then always turns
        ' deletion off.
        ObtienePermisos = Utilidades.ObtienePermisos(bd, "AP.ADMINISTRATIVOS", Utilidades.dsc.idUsuario)
        ObtienePermisos.Eliminar = False
    End Function


    Public Overrides Sub Cargado()

        Tipo_ucControlBusqueda = GetType(ucCajas)
    End Sub
    Public Overrides ReadOnly Property DescripcionRegistro As String
        Get
            Return "Movimiento Caja"
        End Get
    End Property

    ''' <summary>
    ''' Opens the closing movement in a new instance of this control. If idMovimientoCierre is
    ''' Nothing, that instance finds no id and builds a new record.
    ''' </summary>
    Private Sub HlMovimientoCierre_Click(sender As Object, e As RoutedEventArgs)
        Dim mc As movimientoscaja = DataContext
        GestionSeltefen.FuncionesDinamicas.AbrirAp(New GestionSeltefen.ucMovimientoCaja(mc.idMovimientoCierre), OtrosParametros)
    End Sub

    Private Sub HlAlbaranEntrega_Click(sender As Object, e As RoutedEventArgs)

    End Sub

    Private Sub HlFacturaRecibida_Click(sender As Object, e As RoutedEventArgs)
        Dim mc As movimientoscaja = DataContext
        GestionSeltefen.FuncionesDinamicas.AbrirAp(New GestionSeltefen.ucFacturaRecibida(mc.idFacturaRecibida), OtrosParametros)
    End Sub

    Private Sub HlFacturaEmitida_Click(sender As Object, e As RoutedEventArgs)

    End Sub

    ''' <summary>
    ''' Gathers every failing rule before cancelling. Observaciones that NothingAVacio turns into ""
    ''' and an Importe of 0 give two entries keyed by message code, and Cancelar is set.
    ''' </summary>
    Private Sub ucMovimientoCaja_AntesGuardar(sender As Object, e As Bars.ItemClickEventArgs, ByRef Cancelar As Boolean, ByRef MensajesError As Hashtable, OpcionGuardado As Integer) Handles Me.AntesGuardar
        Dim mc As movimientoscaja = DataContext
        Dim mensajes As New Hashtable

        If mc.Observaciones.NothingAVacio = "" Then mensajes.Add("ALMACENAR-OBSERVACIONES_OBLIGATORIAS", "Las observaciones son obligatorias en caso de Movimientos Nuevos")
        If mc.Importe = 0 Then mensajes.Add("ALMACENAR-IMPORTE_DISTINTO_0", "El importe no puede ser 0")
        If mensajes.Count > 0 Then
            MensajesError = mensajes
            Cancelar = True
        End If

    End Sub

    Private Sub ucMovimientoCaja_ImprimirPlantilla(sender As Object, e As Bars.ItemClickEventArgs, idPlantilla As Integer) Handles Me.ImprimirPlantilla
        Select Case idPlantilla

            Case 0 ' RECIBO

                Dim mc As movimientoscaja = DataContext
                ' The receipt is printed only when this Guardar call returns False.
                If Not Guardar(Nothing, Nothing, False, True) Then
                    Dim codigoPlantilla As String = "RECIBO"
                    ' The template id comes from the plantillas row whose Codigo is "RECIBO", not
                    ' from the id 0 used in the combo; First throws if that row is missing.
                    Dim idPlantillaRecibo As Integer = (From x In bd.plantillas Where x.Codigo = codigoPlantilla Select idP = x.idPlantilla).First
                    Dim mcs As New List(Of movimientoscaja)
                    ' Without a date, both Fecha and FechaCreacion get the same server time, so
                    ' the printed receipt carries a date.
                    If mc.Fecha = Nothing Then
                        mc.Fecha = tsl5.bbdd.AhoraMysql(bd)
                        mc.FechaCreacion = mc.Fecha
                    End If
                    ' ImprimeDocumento takes a list, so the single record is wrapped in one.
                    mcs.Add(mc)
                    FuncionesDinamicas.ImprimeDocumento(mcs, idPlantillaRecibo)
                End If

        End Select

    End Sub

    Private Sub ap_EstadoCambiado(EstadoAnterior As Comun.EstadosAplicacion, EstadoNuevo As Comun.EstadosAplicacion) Handles Me.EstadoCambiado
        Select Case EstadoNuevo
            Case Comun.EstadosAplicacion.Modificando
                Dim mc As movimientoscaja = DataContext

                If ObtienePermisos.Modificar Then
                    ' Or evaluates every operand. The branch runs for a supervised movement, one
                    ' linked to a closing, or a Cierre movement, and only for users allowed to
                    ' modify.
                    If mc.FechaSupervision IsNot Nothing Or mc.idMovimientoCierre IsNot Nothing Or mc.Tipo = TipoMovimientoEnum.Cierre Then
                        EstableceSoloLectura(False)
                        ContenedorAplicacion.btGuardar.IsEnabled = True
                        ContenedorAplicacion.btGuardarYBuscar.IsEnabled = True
                    End If
                End If
        End Select
    End Sub
    ' Keeps the saved record's id, so a refresh reloads it, a new one included.
    Private Sub ucMovimientoCaja_GuardaId(sender As Object, e As DevExpress.Xpf.Bars.ItemClickEventArgs, OpcionGuardado As Integer) Handles Me.DespuesGuardar
        _idMovimiento = CType(DataContext, movimientoscaja).idMovimiento
    End Sub
End Class
