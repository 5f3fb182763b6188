' Shows every row of the bancos table in an editable grid and looks up the user's "AP.BANCOS"
' permissions. ObtieneBD creates the context that both EstableceDCPrincipal and ObtienePermisos
' read, so it has to run before either of them. New grid rows start with empty texts and Obsoleto
' set to False.
Imports System.Data.Entity
Imports tsWPF
Imports tsWPF.Comun
Imports bdGestionSeltefen
Imports DevExpress.Xpf.Grid
Imports DevExpress.Xpf.Bars

Public Class ucBancos
    Inherits tsWPF.tsUserControl

    ''' <summary>
    ''' Context created by ObtieneBD. It stays Nothing until then, and both the grid query and the
    ''' permission lookup read it.
    ''' </summary>
    Private bd As gestionseltefenEntities

    Public Sub New()
        MyBase.New()

        ' Llamada necesaria para inicializar el diseñador
        InitializeComponent()

        ' Insertar cualquier inicialización después de la llamada a InitializeComponent().

    End Sub

    Public Overrides ReadOnly Property idRegistroAplicacionActual As String
        Get
            Return "Bancos"
        End Get
    End Property

    Public Overrides ReadOnly Property DescripcionRegistro As String
        Get
            Return "Bancos"
        End Get
    End Property

    Public Overrides ReadOnly Property NombreTablaBase As String
        Get
            Return "bancos"
        End Get
    End Property

    Public Overrides Sub EstableceDataContextSecundarios(Optional Background As Boolean = False)
    End Sub

    Public Overrides Sub EstableceTitulo()
        Me.docpanel.Caption = "Bancos"
    End Sub

    Public Overrides Sub Cargado()
        ' Hides the status item and the New button and shows Save, so changes made in the grid are
        ' saved from this control.
        ContenedorAplicacion.siEstado.IsVisible = False
        ContenedorAplicacion.btNuevo.IsVisible = False
        ContenedorAplicacion.btGuardar.IsVisible = True
    End Sub

    Public Overrides Function EstableceDCPrincipal(Optional Background As Boolean = False, Optional FuerzaNuevo As Boolean = False, Optional Refrescar As Boolean = False) As EstadosAplicacion
        Dim consultaBancos = From b In bd.bancos Select b

        ' The grid is bound to the query itself, not a materialized list, so it enumerates the
        ' query against bd.
        gc.ItemsSource = consultaBancos

        Return EstadosAplicacion.Libre
    End Function

    Public Overrides Function ObtieneBD() As Object
        bd = gestionseltefenEntities.NuevoContexto(False, False, True, Nothing, True, Nothing)
        Return bd
    End Function

    Public Overrides Function ObtienePermisos() As tsWPF.Permisos
        Return Utilidades.ObtienePermisos(bd, "AP.BANCOS", Utilidades.dsc.idUsuario)
    End Function

    Private Sub tvBancos_InitNewRow(sender As Object, e As InitNewRowEventArgs)

        ' A new row gets empty strings instead of Nothing for its text cells and is marked as not
        ' obsolete.
        gc.SetCellValue(e.RowHandle, "Codigo", "")
        gc.SetCellValue(e.RowHandle, "Nombre", "")
        gc.SetCellValue(e.RowHandle, "BIC", "")
        gc.SetCellValue(e.RowHandle, "Obsoleto", False)

    End Sub
End Class
