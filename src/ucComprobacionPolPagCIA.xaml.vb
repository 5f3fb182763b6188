' Shows a read-only grid of policies returned by polizassg.ListadoPolizasCIAsFechasInexistentes
' and opens the policy screen for a chosen row. ObtieneBD creates the entity context and keeps it
' in bd. EstableceDCPrincipal and ObtienePermisos both read that field, so the context must exist
' before they run.
Imports tsWPF
Imports DevExpress.Xpf.Grid
Imports bdGestionSeltefen

Public Class ucComprobacionPolPagCIA
    Inherits tsUserControl

    Public Sub New()
        ' Llamada necesaria para el diseñador.
        InitializeComponent()
    End Sub

#Region " Cosas fijas del RegistroAplicacion "
    Public Overrides ReadOnly Property idRegistroAplicacionActual As String
        Get
            Return "ComprobacionPolizasPagoCia"
        End Get
    End Property
    Public Overrides ReadOnly Property DescripcionRegistro As String
        Get
            Return "Comprobación Pólizas Pago Compañía"
        End Get
    End Property
    Public Overrides ReadOnly Property NombreTablaBase As String
        Get
            Return "polizassg"
        End Get
    End Property
#End Region

    Public Overrides Sub EstableceDataContextSecundarios(Optional Background As Boolean = False)

    End Sub

    Public Overrides Sub EstableceTitulo()
        docpanel.Caption = DescripcionRegistro
    End Sub

    Public Overrides Sub Cargado()

    End Sub

    ''' <summary>
    ''' Assigned only in ObtieneBD.
    ''' </summary>
    Dim bd As gestionseltefenEntities
    Dim DataContextEstablecido As Boolean

    Dim tablaResultados As DataTable

    ''' <summary>
    ''' Rebinds the grid straight from the query. The Background, FuerzaNuevo and Refrescar
    ''' arguments are ignored, and the result is always EnProceso.
    ''' </summary>
    Public Overrides Function EstableceDCPrincipal(Optional Background As Boolean = False, Optional FuerzaNuevo As Boolean = False, Optional Refrescar As Boolean = False) As Comun.EstadosAplicacion
        gc.ItemsSource = polizassg.ListadoPolizasCIAsFechasInexistentes(bd)
        Return Comun.EstadosAplicacion.EnProceso
    End Function

    Public Overrides Function ObtieneBD() As Object
        bd = gestionseltefenEntities.NuevoContexto(False, False, True, Nothing, True, Nothing)
        Return bd
    End Function

    ''' <summary>
    ''' Starts from the user's rights on AP.CONTABILIDAD, then clears modify, delete and new. The
    ''' screen stays view-only whatever those rights grant.
    ''' </summary>
    Public Overrides Function ObtienePermisos() As tsWPF.Permisos
        Dim ps As tsWPF.Permisos = Utilidades.ObtienePermisos(bd, "AP.CONTABILIDAD", Utilidades.dsc.idUsuario)
        ps.Modificar = False
        ps.Eliminar = False
        ps.Nuevos = False
        Return ps
    End Function

    ''' <summary>
    ''' Opens the first selected row, not the linked cell. The cast assumes grid items are
    ''' polizassg.
    ''' </summary>
    Private Sub uc_Enlazar(Celda As EditGridCellData, Defecto As Boolean) Handles Me.Enlazar
        Dim id As Integer = CType(gc.SelectedItems(0), bdGestionSeltefen.polizassg).idPoliza
        FuncionesDinamicas.AbrirAp(New ucPolizaSG(id, Nothing, Nothing), "")
    End Sub
End Class
