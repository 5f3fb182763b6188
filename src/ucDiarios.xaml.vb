Imports System.Linq.Dynamic
Imports bdGestionSeltefen
Imports tsWPF
Imports tsWPF.Comun

''' <summary>
''' List of journal entries (asientos); each row opens ucDiario. ucDiario uses this screen as its
''' search screen.
''' </summary>
Public Class ucDiarios
    Inherits tsUserControl

    Private bd As gestionseltefenEntities

    Public Sub New()
        InitializeComponent()
    End Sub

    Public Overrides ReadOnly Property idRegistroAplicacionActual As String
        Get
            Return "Diarios"
        End Get
    End Property

    Public Overrides ReadOnly Property DescripcionRegistro As String
        Get
            Return "Diario"
        End Get
    End Property

    Public Overrides ReadOnly Property NombreTablaBase As String
        Get
            Return "asientos"
        End Get
    End Property

    Public Overrides Sub EstableceDataContextSecundarios(Optional Background As Boolean = False)
    End Sub

    Public Overrides Sub EstableceTitulo()
        docpanel.Caption = "Diario"
    End Sub

    Public Overrides Sub Cargado()
        ' The start date is set one month back so the first load brings only recent entries. The
        ' end date starts empty, which applies no upper bound.
        deFechaInicio.EditValue = Today.AddMonths(-1)
        GridSeleccion = gc
    End Sub

    Public Overrides Function EstableceDCPrincipal(Optional Background As Boolean = False, Optional FuerzaNuevo As Boolean = False, Optional Refrescar As Boolean = False) As EstadosAplicacion
        ' Entries load on a background load or on a refresh. Either way the method returns
        ' ControlVisible.
        If Background Or Refrescar Then ObtieneAsientos()
        Return EstadosAplicacion.ControlVisible
    End Function

    Public Overrides Function ObtieneBD() As Object
        bd = gestionseltefenEntities.NuevoContexto(False, False, True, Nothing, True, Nothing)
        Return bd
    End Function

    Public Overrides Function ObtienePermisos() As tsWPF.Permisos
        Dim p = bdGestionSeltefen.Utilidades.ObtienePermisos(bd, "AP.CONTABILIDAD", bdGestionSeltefen.Utilidades.dsc.idUsuario)
        p.Eliminar = False
        Return p
    End Function

    Private Sub ObtieneAsientos()
        Try
            ' The accounting year of each entry is loaded with it, so the grid can show it once
            ' the list is materialized.
            Dim q As IQueryable(Of asientos) = bd.asientos.Include("ejercicioscontables")
            Dim TextoBusqueda As String = teBusqueda.Text.Trim
            If TextoBusqueda <> "" Then
                ' The trimmed search text becomes a Dynamic LINQ filter over idAsiento,
                ' NumeroAsiento and Fecha, built with the "and" option. Parametros is passed along
                ' as its parameter array.
                Dim Parametros(0) As Object
                q = q.Where(tsWPF.Utilidades.Varias.GeneraExpresionBusqueda(TextoBusqueda, {"idAsiento", "NumeroAsiento"}, Nothing, {"Fecha"}, Nothing, "and"), Parametros)
            End If
            ' An empty date editor gives Nothing and adds no bound. Both bounds are inclusive, so
            ' an entry dated exactly on the start or end date is kept.
            Dim FechaInicio As Date? = deFechaInicio.EditValue, FechaFin As Date? = deFechaFin.EditValue
            If FechaInicio.HasValue Then q = q.Where(Function(x) x.Fecha >= FechaInicio.Value)
            If FechaFin.HasValue Then q = q.Where(Function(x) x.Fecha <= FechaFin.Value)
            ' Entries are ordered newest date first and, within one date, highest entry number
            ' first.
            gc.ItemsSource = q.OrderByDescending(Function(x) x.Fecha).ThenByDescending(Function(x) x.NumeroAsiento).ToList
        Catch ex As Exception
            FuncionesDinamicas.ErrorNoControladoAp(Me, ex)
            DevExpress.Xpf.Core.DXMessageBox.Show(ex.Message, "Error")
        End Try
    End Sub

    Private Sub BtBuscar_Click(sender As Object, e As Windows.RoutedEventArgs)
        ObtieneAsientos()
    End Sub

    Private Sub Nuevo() Handles Me.BotonNuevoPulsado
        ' Passing Nothing opens ucDiario for a new entry.
        FuncionesDinamicas.AbrirAp(New ucDiario(Nothing), "")
    End Sub

    Private Sub ap_Enlazar(Celda As DevExpress.Xpf.Grid.EditGridCellData, Defecto As Boolean) Handles Me.Enlazar
        ' The clicked cell is not used. The entry opened is the grid's current row, cast to
        ' asientos.
        FuncionesDinamicas.AbrirAp(New ucDiario(CType(gc.CurrentItem, asientos).idAsiento), "")
    End Sub

End Class
