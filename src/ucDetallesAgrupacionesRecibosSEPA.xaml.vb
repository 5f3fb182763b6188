' Shows one SEPA receipt grouping, either loaded by its id or created empty, and lists its
' receipts in the gcDetalles grid. ObtieneBD must run before EstableceDCPrincipal, because only
' ObtieneBD assigns the bd context that the load query uses. EstableceTitulo reads ra, which only
' EstableceDCPrincipal assigns. After each save, the id is read back from the DataContext, so the
' next load takes the edit path.
Imports bdGestionSeltefen
Imports tsWPF

Public Class ucDetallesAgrupacionesRecibosSEPA
    Inherits tsWPF.tsUserControl
    Private bd As gestionseltefenEntities
    ''' <summary>
    ''' Nothing means the control starts on a new grouping.
    ''' </summary>
    Friend _idAgrupacionRecibosSEPA As Integer?
    Private ra As detallesagrupacionrecibossepa
    Sub New(Optional idAgrupacionRecibo As Integer? = Nothing)

        ' Llamada necesaria para diseñador.
        InitializeComponent()
        _idAgrupacionRecibosSEPA = idAgrupacionRecibo

    End Sub

    Public Overrides ReadOnly Property idRegistroAplicacionActual As String
        Get
            ' A new record has no id yet, so a fixed key stands in for it; otherwise the key is
            ' built from the bound grouping's id, for example "AgrupacionRecibo.42".
            If Estado = Comun.EstadosAplicacion.Nuevo Then
                Return "AgrupacionRecibo.Nuevo"
            Else
                Return "AgrupacionRecibo." & DirectCast(DataContext, detallesagrupacionrecibossepa).idAgrupacionRecibosSepa.ToString
            End If
        End Get
    End Property

    Public Overrides ReadOnly Property DescripcionRegistro As String
        Get
            Return "Agrupación Recibo"
        End Get
    End Property

    Public Overrides ReadOnly Property NombreTablaBase As String
        Get
            Return "detallesagrupacionrecibossepa"
        End Get
    End Property

    Public Overrides Sub EstableceDataContextSecundarios(Optional Background As Boolean = False)

    End Sub

    Public Overrides Sub EstableceTitulo()
        docpanel.Caption = "Agrupación Recibo " & ra.idAgrupacionRecibosSepa
    End Sub

    Public Overrides Sub Cargado()
        Tipo_ucControlBusqueda = GetType(ucAgrupacionesRecibosSEPA)
    End Sub

    Public Overrides Function EstableceDCPrincipal(Optional Background As Boolean = False, Optional FuerzaNuevo As Boolean = False, Optional Refrescar As Boolean = False) As Comun.EstadosAplicacion
        Dim estado As Comun.EstadosAplicacion
        ' FuerzaNuevo creates a blank record even when an id is stored.
        If FuerzaNuevo OrElse Not _idAgrupacionRecibosSEPA.HasValue Then
            ra = New detallesagrupacionrecibossepa
            estado = Comun.EstadosAplicacion.Nuevo
        Else
            Dim idAgrupacion = _idAgrupacionRecibosSEPA.Value

            ' First throws if no row has this id.
            ra = (From X In bd.detallesagrupacionrecibossepa Where X.idAgrupacionRecibosSepa = idAgrupacion).First
            estado = Comun.EstadosAplicacion.Edicion
        End If
        DataContext = ra
        ' The grid shows the grouping's receipts collection, so it is rebound every time the
        ' record changes.
        gcDetalles.ItemsSource = ra.recibos
        Return estado
    End Function

    Public Overrides Function ObtieneBD() As Object
        ' Each call creates a new context and replaces bd.
        bd = gestionseltefenEntities.NuevoContexto(False, False, True, Nothing, True, Nothing)
        Return bd
    End Function

    Public Overrides Function ObtienePermisos() As tsWPF.Permisos
        Return Utilidades.ObtienePermisos(bd, "AP.CONTABILIDAD", Utilidades.dsc.idUsuario)
    End Function

    Private Sub ucDetalleAgrupacion_DespuesGuardar(sender As Object, e As DevExpress.Xpf.Bars.ItemClickEventArgs, OpcionGuardado As Integer) Handles Me.DespuesGuardar
        Dim ra As detallesagrupacionrecibossepa = DirectCast(DataContext, detallesagrupacionrecibossepa)
        ' The saved entity now carries its id, so a later reload fetches this row instead of
        ' creating a new one.
        _idAgrupacionRecibosSEPA = ra.idAgrupacionRecibosSepa
    End Sub
End Class
