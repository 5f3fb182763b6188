Imports bdGestionSeltefen
Imports tsWPF
Imports tsWPF.Comun

''' <summary>
''' Agrarian portfolio of one accounting year: per agent, the number of policies, the net
''' premium and the commissions. Opened from ucPolizasAgrario, action 3.
''' </summary>
Public Class ucCarteraAgr
    Inherits tsUserControl

    ''' <summary>
    ''' Database context created by ObtieneBD. ObtienePermisos and ObtieneCartera both read it, so
    ''' ObtieneBD has to run before either of them.
    ''' </summary>
    Private bd As gestionseltefenEntities

    Public Sub New()
        InitializeComponent()
    End Sub

    Public Overrides ReadOnly Property idRegistroAplicacionActual As String
        Get
            Return "Cartera Agrario"
        End Get
    End Property

    Public Overrides ReadOnly Property DescripcionRegistro As String
        Get
            Return "Cartera Agrario"
        End Get
    End Property

    Public Overrides ReadOnly Property NombreTablaBase As String
        Get
            Return ""
        End Get
    End Property

    Public Overrides Sub EstableceDataContextSecundarios(Optional Background As Boolean = False)
    End Sub

    Public Overrides Sub EstableceTitulo()
        docpanel.Caption = "Cartera Agrario"
    End Sub

    Public Overrides Sub Cargado()
        ' The year box starts at the current year and gc becomes the selection grid. The grid
        ' stays empty until the user searches or the screen is refreshed.
        teAño.EditValue = Today.Year
        GridSeleccion = gc
    End Sub

    Public Overrides Function EstableceDCPrincipal(Optional Background As Boolean = False, Optional FuerzaNuevo As Boolean = False, Optional Refrescar As Boolean = False) As EstadosAplicacion
        ' Only a refresh runs the query. The first load returns Inicial without touching the
        ' database.
        If Refrescar Then ObtieneCartera()
        Return EstadosAplicacion.Inicial
    End Function

    Public Overrides Function ObtieneBD() As Object
        bd = gestionseltefenEntities.NuevoContexto()
        Return bd
    End Function

    Public Overrides Function ObtienePermisos() As tsWPF.Permisos
        Dim p As tsWPF.Permisos = bdGestionSeltefen.Utilidades.ObtienePermisos(bd, "AP.SEG-AGRARIOS", bdGestionSeltefen.Utilidades.dsc.idUsuario)
        ' Delete and new are switched off whatever the profile grants, so the screen only shows
        ' data.
        p.Eliminar = False
        p.Nuevos = False
        Return p
    End Function

    Private Sub ObtieneCartera()
        Try
            ' An empty year skips the query and leaves the previous rows in the grid. Non-numeric
            ' text makes CInt throw, and the catch below handles it.
            If teAño.Text = "" Then Exit Sub
            Dim año As Integer = CInt(teAño.EditValue)
            ' Rows of the year's view are grouped by agent id, code and name, so two agents with
            ' the same name stay apart. Polizas counts view rows, and the three amounts are summed
            ' per group. For example, three rows for one agent with net premiums 100, 200 and 50
            ' give Polizas 3 and PrimaComercialNeta 350. The groups are sorted by agent name.
            gc.ItemsSource = (From x In bd.vf_polagrextendidas Where x.anoContable = año
                              Group x By x.idAgente, x.CodigoAgente, x.Agente Into g = Group
                              Order By Agente
                              Select CodigoAgente, Agente, Polizas = g.Count, PrimaComercialNeta = g.Sum(Function(y) y.primaComercialNeta),
                                     TotalComisiones = g.Sum(Function(y) y.totalComisiones), TotalPrevistas = g.Sum(Function(y) y.totalPrevistas)).ToList
        Catch ex As Exception
            ' The error is logged first and then shown to the user, and the grid keeps its
            ' previous contents.
            FuncionesDinamicas.ErrorNoControladoAp(Me, ex)
            DevExpress.Xpf.Core.DXMessageBox.Show(ex.Message, "Error")
        End Try
    End Sub

    Private Sub BtBuscar_Click(sender As Object, e As Windows.RoutedEventArgs)
        ObtieneCartera()
    End Sub

End Class
