' Edits one invoice series record held as the DataContext, either a new blank entity or one loaded
' by id. ObtieneBD creates the context in bd that the loading methods query, so it must run before
' them. EstableceDCPrincipal returns Nuevo or Modificacion, and the title and record key are built
' from that state and the series code. _idSerie starts from the constructor argument and is
' refreshed after each save.
Imports System.Windows
Imports System.Windows.Controls
Imports DevExpress.Xpf.Bars
Imports DevExpress.Xpf.Editors
Imports DevExpress.Xpf.Grid
Imports tsl5
Imports tsWPF
Imports tsWPF.Comun

Partial Public Class ucSerieFactura
    Inherits tsUserControl
    Dim bd As bdGestionSeltefen.gestionseltefenEntities

    ''' <summary>
    ''' Nothing means the control edits a new record; a value selects the row that
    ''' EstableceDCPrincipal loads.
    ''' </summary>
    Private _idSerie As Integer?
    Public Overrides Sub Cargado()
        Me.Tipo_ucControlBusqueda = GetType(ucSeriesFacturas)

    End Sub
    Public Overrides Function EstableceDCPrincipal(Optional Background As Boolean = False, Optional FuerzaNuevo As Boolean = False, Optional Refrescar As Boolean = False) As EstadosAplicacion

        Dim serie As bdGestionSeltefen.seriesfacturas
        Dim retorno As EstadosAplicacion
        ' FuerzaNuevo overrides a stored id, and clearing _idSerie keeps later refreshes on a
        ' blank record until the next save sets it again.
        If FuerzaNuevo OrElse Not _idSerie.HasValue Then
            serie = New bdGestionSeltefen.seriesfacturas
            DataContext = serie
            _idSerie = Nothing
            retorno = EstadosAplicacion.Nuevo
        Else
            ' First throws if no row has this id, for example after the row was removed elsewhere.
            serie = (From x In bd.seriesfacturas Where x.idSerieFactura = _idSerie).First
            retorno = EstadosAplicacion.Modificacion
        End If
        DataContext = serie
        Return retorno

    End Function

    Public Overrides Sub EstableceDataContextSecundarios(Optional Background As Boolean = False)
        cbCLF.ItemsSource = DescripcionValor.EnumADescripcionValor(GetType(bdGestionSeltefen.seriesfacturas.ClaseFacturaEnum), Nothing).ToList
        ' These three lookup lists share the enumeraciones table, and each is restricted by its
        ' own group code.
        cbTVF.ItemsSource = (From x In bd.enumeraciones Where x.gruposenumeraciones.Grupo = "TFVF").ToList
        cbTT.ItemsSource = (From x In bd.enumeraciones Where x.gruposenumeraciones.Grupo = "TTVF").ToList
        cbCOE.ItemsSource = (From x In bd.enumeraciones Where x.gruposenumeraciones.Grupo = "COOEVF").ToList
        cbSerieR.ItemsSource = (From x In bd.seriesfacturas Order By x.Descripcion).ToList
    End Sub

    Public Overrides Sub EstableceTitulo()
        ' A Serie of "A" gives the caption "Serie Factura A" and the tag "Serie Factura.A".
        If Estado = EstadosAplicacion.Modificacion Then
            Dim serie As bdGestionSeltefen.seriesfacturas = DataContext
            docpanel.Caption = "Serie Factura " & serie.Serie
            docpanel.Tag = "Serie Factura." & serie.Serie
        Else
            docpanel.Caption = "Serie Factura Nueva"
            docpanel.Tag = "Serie Factura.Nueva"
        End If
    End Sub

    Public Overrides ReadOnly Property idRegistroAplicacionActual As String
        Get
            If Estado = EstadosAplicacion.Nuevo Then
                Return "Serie Factura.Nuevo"
            Else
                Dim serie As bdGestionSeltefen.seriesfacturas = DataContext
                Return "Serie Factura." & serie.Serie
            End If
        End Get
    End Property

    Public Overrides ReadOnly Property NombreTablaBase As String
        Get
            Return "seriesfacturas"
        End Get
    End Property

    Public Overrides ReadOnly Property DescripcionRegistro As String
        Get
            Return "Serie Factura"
        End Get
    End Property

    Public Overrides Function ObtieneBD() As Object
        bd = bdGestionSeltefen.gestionseltefenEntities.NuevoContexto(False, False, True, Nothing, True, Nothing)
        Return bd
    End Function

    Public Overrides Function ObtienePermisos() As tsWPF.Permisos
        ' Rights come from the AP.CONTABILIDAD area for the current user, with Eliminar forced off
        ' so deletion is not granted from this control.
        Dim permisos = bdGestionSeltefen.Utilidades.ObtienePermisos(bd, "AP.CONTABILIDAD", bdGestionSeltefen.Utilidades.dsc.idUsuario)
        permisos.Eliminar = False
        Return permisos
    End Function

    ''' <summary>
    ''' Passing Nothing opens an empty series, and an id opens that stored series for editing.
    ''' </summary>
    Sub New(Optional idSerieFactura As Integer? = Nothing)

        ' Llamada necesaria para el diseñador.
        InitializeComponent()

        ' Agregue cualquier inicialización después de la llamada a InitializeComponent().
        _idSerie = idSerieFactura
    End Sub

    ' Keeps the saved record's id, so a refresh reloads it, a new one included.
    Private Sub ucSerieFactura_GuardaId(sender As Object, e As DevExpress.Xpf.Bars.ItemClickEventArgs, OpcionGuardado As Integer) Handles Me.DespuesGuardar
        _idSerie = CType(DataContext, bdGestionSeltefen.seriesfacturas).idSerieFactura
    End Sub
End Class
