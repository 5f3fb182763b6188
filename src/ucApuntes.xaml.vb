Imports bdGestionSeltefen
Imports tsWPF
Imports tsWPF.Comun

''' <summary>
''' Ledger extract ("Extracto de cuentas (mayor)"): the entries (apuntes) of the accounts whose
''' number starts with the given text, in one fiscal year and date range. Opened from ucCuentas.
''' </summary>
Public Class ucApuntes
    Inherits tsUserControl

    ''' <summary>
    ''' Context created in ObtieneBD; all queries in this control use it.
    ''' </summary>
    Private bd As gestionseltefenEntities

    Public Sub New()
        InitializeComponent()
    End Sub

    Public Overrides ReadOnly Property idRegistroAplicacionActual As String
        Get
            Return "ExtractoCuentas"
        End Get
    End Property

    Public Overrides ReadOnly Property DescripcionRegistro As String
        Get
            Return "Extracto de Cuentas"
        End Get
    End Property

    Public Overrides ReadOnly Property NombreTablaBase As String
        Get
            Return "apuntes"
        End Get
    End Property

    Public Overrides Sub EstableceDataContextSecundarios(Optional Background As Boolean = False)
        ' Years are listed newest first, and the newest is selected when nothing is chosen yet.
        ' With no years the combo stays empty and ObtieneApuntes returns early.
        Dim ejercicios = bd.ejercicioscontables.OrderByDescending(Function(x) x.FechaInicio).ToList
        cbEjercicio.ItemsSource = ejercicios
        If cbEjercicio.EditValue Is Nothing AndAlso ejercicios.Any Then cbEjercicio.EditValue = ejercicios.First.idEjercicio
    End Sub

    Public Overrides Sub EstableceTitulo()
        docpanel.Caption = "Extracto de Cuentas"
    End Sub

    Public Overrides Sub Cargado()
        ' This is a read-only view: the save button is hidden, and ObtienePermisos also removes
        ' delete and new.
        ContenedorAplicacion.btGuardar.IsVisible = False
        GridSeleccion = gc
    End Sub

    Public Overrides Function EstableceDCPrincipal(Optional Background As Boolean = False, Optional FuerzaNuevo As Boolean = False, Optional Refrescar As Boolean = False) As EstadosAplicacion
        ' Without Refrescar the grid is left unchanged; otherwise data is loaded by the Buscar
        ' button.
        If Refrescar Then ObtieneApuntes()
        Return EstadosAplicacion.ControlVisible
    End Function

    Public Overrides Function ObtieneBD() As Object
        bd = gestionseltefenEntities.NuevoContexto(False, False, True, Nothing, True, Nothing)
        Return bd
    End Function

    Public Overrides Function ObtienePermisos() As tsWPF.Permisos
        Dim p = bdGestionSeltefen.Utilidades.ObtienePermisos(bd, "AP.CONTABILIDAD", bdGestionSeltefen.Utilidades.dsc.idUsuario)
        ' Whatever AP.CONTABILIDAD grants, deleting and creating records are turned off in this
        ' view.
        p.Eliminar = False
        p.Nuevos = False
        Return p
    End Function

    Private Sub ObtieneApuntes()
        Try
            ' With no year selected the grid keeps its current contents.
            If cbEjercicio.EditValue Is Nothing Then Exit Sub
            Dim idEjercicio As Integer = CInt(cbEjercicio.EditValue)
            ' The text is matched as a prefix: "57" gives accounts 570000 and 572001, and an empty
            ' text gives every account in the year.
            Dim Cuenta As String = teCuenta.Text.Trim
            Dim FechaInicio As Date? = deFechaInicio.EditValue, FechaFin As Date? = deFechaFin.EditValue
            ' Include loads each entry with its asiento and cuenta, which the filters, the sort
            ' and the grid rows use.
            Dim q = bd.apuntes.Include("asientos").Include("cuentas").Where(Function(x) x.asientos.idEjercicio = idEjercicio AndAlso x.cuentas.NumeroCuenta.StartsWith(Cuenta))
            ' An empty date editor means no limit on that side; both limits include the boundary
            ' date.
            If FechaInicio.HasValue Then q = q.Where(Function(x) x.asientos.Fecha >= FechaInicio.Value)
            If FechaFin.HasValue Then q = q.Where(Function(x) x.asientos.Fecha <= FechaFin.Value)
            ' Rows are sorted by account, then date, then entry number; ToList runs the query
            ' once.
            gc.ItemsSource = q.OrderBy(Function(x) x.cuentas.NumeroCuenta).ThenBy(Function(x) x.asientos.Fecha).ThenBy(Function(x) x.asientos.NumeroAsiento).ToList
        Catch ex As Exception
            ' On error the grid keeps what it showed before.
            FuncionesDinamicas.ErrorNoControladoAp(Me, ex)
            DevExpress.Xpf.Core.DXMessageBox.Show(ex.Message, "Error")
        End Try
    End Sub

    Private Sub BtBuscar_Click(sender As Object, e As Windows.RoutedEventArgs)
        ObtieneApuntes()
    End Sub

    Private Sub ap_Enlazar(Celda As DevExpress.Xpf.Grid.EditGridCellData, Defecto As Boolean) Handles Me.Enlazar
        ' Enlazar opens the journal at the entry of the current row, reading its idAsiento from
        ' the apunte.
        FuncionesDinamicas.AbrirAp(New ucDiario(CType(gc.CurrentItem, apuntes).idAsiento), "")
    End Sub

End Class
