' Lists invoice series in the gcSeries grid and opens ucSerieFactura editors from it.
' EstableceDCPrincipal reloads the grid from bd, which ObtieneBD must have created first. The
' cbIncluirBajas check box decides whether rows with FechaBaja set are shown. The container's new
' button opens a blank editor, and the Enlazar event opens the focused row's record by its id.
Imports DevExpress.Xpf.Bars
Imports DevExpress.Xpf.Editors
Imports DevExpress.Xpf.Grid
Imports tsWPF
Imports tsWPF.Comun

Partial Public Class ucSeriesFacturas
    Inherits tsWPF.tsUserControl
    Dim bd As bdGestionSeltefen.gestionseltefenEntities
    Sub New()
        MyBase.New()
        ' Llamada necesaria para el diseñador.
        InitializeComponent()

        ' Agregue cualquier inicialización después de la llamada a InitializeComponent().
    End Sub

    Public Overrides Sub Cargado()
        ' Hooks the shared container button, so a click on it opens a new series editor through
        ' Nuevo.
        AddHandler ContenedorAplicacion.btNuevo.ItemClick, AddressOf Nuevo
    End Sub

    Public Overrides Function EstableceDCPrincipal(Optional Background As Boolean = False, Optional FuerzaNuevo As Boolean = False, Optional Refrescar As Boolean = False) As EstadosAplicacion

        ' IsChecked is nullable, and Nothing counts as False, so only series without FechaBaja
        ' appear in that case.
        If cbIncluirBajas.IsChecked Then
            gcSeries.ItemsSource = (From x In bd.seriesfacturas Order By x.Serie).ToList
        Else
            gcSeries.ItemsSource = (From x In bd.seriesfacturas Where x.FechaBaja = Nothing Order By x.Serie).ToList
        End If
        Return EstadosAplicacion.Navegacion
    End Function

    Public Overrides Sub EstableceDataContextSecundarios(Optional Background As Boolean = False)

    End Sub

    Public Overrides Sub EstableceTitulo()

        docpanel.Caption = "Series de Facturas"
    End Sub

    Public Overrides ReadOnly Property idRegistroAplicacionActual As String
        Get
            ' Appending OtrosParametros keeps lists opened with different parameters apart.
            Return "SeriesFacturas-" & OtrosParametros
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

        Dim permisos = bdGestionSeltefen.Utilidades.ObtienePermisos(bd, "AP.CONTABILIDAD", bdGestionSeltefen.Utilidades.dsc.idUsuario)
        permisos.Eliminar = False
        Return permisos
    End Function

    Private Sub Nuevo(sender As Object, e As ItemClickEventArgs)
        ' The new editor receives this list's OtrosParametros.
        FuncionesDinamicas.AbrirAp(New ucSerieFactura(Nothing), OtrosParametros)
    End Sub

    Private Sub ap_Enlazar(Celda As EditGridCellData, Defecto As Boolean) Handles Me.Enlazar
        Dim sf As bdGestionSeltefen.seriesfacturas = gcSeries.CurrentItem
        ' Only the id is passed on, so the editor reloads the row from its own context.
        FuncionesDinamicas.AbrirAp(New ucSerieFactura(sf.idSerieFactura), "")
    End Sub

    Private Sub cbIncluirBajas_EditValueChanged(sender As Object, e As EditValueChangedEventArgs)
        ' Rerunning the query applies the new check box state straight away.
        EstableceDCPrincipal()
    End Sub
End Class
