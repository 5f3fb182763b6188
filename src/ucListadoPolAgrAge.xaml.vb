Imports bdGestionSeltefen
Imports tsWPF
Imports tsWPF.Comun

''' <summary>
''' Agrarian policies of one agent (or of all agents) in one accounting year, grouped by agent.
''' Opened from ucPolizasAgrario, action 2.
''' </summary>
Public Class ucListadoPolAgrAge
    Inherits tsUserControl

    Private bd As gestionseltefenEntities

    Public Sub New()
        InitializeComponent()
    End Sub

    Public Overrides ReadOnly Property idRegistroAplicacionActual As String
        Get
            Return "Listado Pólizas Agrario Agentes"
        End Get
    End Property

    Public Overrides ReadOnly Property DescripcionRegistro As String
        Get
            Return "Listado Pólizas Agrario Agentes"
        End Get
    End Property

    Public Overrides ReadOnly Property NombreTablaBase As String
        Get
            Return ""
        End Get
    End Property

    Public Overrides Sub EstableceDataContextSecundarios(Optional Background As Boolean = False)
        ' Fills the agent selector, sorted by name.
        cbAgente.ItemsSource = bd.agentes.OrderBy(Function(x) x.Nombre).ToList
    End Sub

    Public Overrides Sub EstableceTitulo()
        docpanel.Caption = "Listado Pólizas Agrario Agentes"
    End Sub

    Public Overrides Sub Cargado()
        ' The year filter starts at the current year.
        teAño.EditValue = Today.Year
        GridSeleccion = gc
    End Sub

    Public Overrides Function EstableceDCPrincipal(Optional Background As Boolean = False, Optional FuerzaNuevo As Boolean = False, Optional Refrescar As Boolean = False) As EstadosAplicacion
        ' Rows are queried only on a refresh, so the grid stays empty until Buscar is pressed or a
        ' refresh is asked for.
        If Refrescar Then ObtienePolizas()
        Return EstadosAplicacion.Inicial
    End Function

    Public Overrides Function ObtieneBD() As Object
        bd = gestionseltefenEntities.NuevoContexto()
        Return bd
    End Function

    Public Overrides Function ObtienePermisos() As tsWPF.Permisos
        Dim p As tsWPF.Permisos = bdGestionSeltefen.Utilidades.ObtienePermisos(bd, "AP.SEG-AGRARIOS", bdGestionSeltefen.Utilidades.dsc.idUsuario)
        ' The listing is read-only: no deleting or creating, whatever the permissions say.
        p.Eliminar = False
        p.Nuevos = False
        Return p
    End Function

    Private Sub ObtienePolizas()
        Try
            Dim q As IQueryable(Of vf_polagrextendidas) = bd.vf_polagrextendidas
            ' With no agent chosen, every agent's policies are listed.
            If cbAgente.EditValue IsNot Nothing Then
                Dim idAgente As Integer = CInt(cbAgente.EditValue)
                q = q.Where(Function(x) x.idAgente = idAgente)
            End If
            ' An empty year skips the year filter. A value CInt cannot convert throws and is
            ' handled by the catch below.
            If teAño.EditValue IsNot Nothing AndAlso teAño.Text <> "" Then
                Dim año As Integer = CInt(teAño.EditValue)
                q = q.Where(Function(x) x.anoContable = año)
            End If
            ' ToList runs the query on the database. Rows are grouped by agent, then plan line,
            ' then policy.
            gc.ItemsSource = q.OrderBy(Function(x) x.Agente).ThenBy(Function(x) x.PlanLinea).ThenBy(Function(x) x.poliza).ToList
        Catch ex As Exception
            ' The error is logged and shown. Because the assignment never ran, the grid keeps its
            ' earlier rows.
            FuncionesDinamicas.ErrorNoControladoAp(Me, ex)
            DevExpress.Xpf.Core.DXMessageBox.Show(ex.Message, "Error")
        End Try
    End Sub

    Private Sub BtBuscar_Click(sender As Object, e As Windows.RoutedEventArgs)
        ObtienePolizas()
    End Sub

    Private Sub ap_Enlazar(Celda As DevExpress.Xpf.Grid.EditGridCellData, Defecto As Boolean) Handles Me.Enlazar
        ' Opens the policy editor for the current row's idPolizaAgrario.
        FuncionesDinamicas.AbrirAp(New ucPolizaAgrario(CType(gc.CurrentItem, vf_polagrextendidas).idPolizaAgrario), "")
    End Sub

End Class
