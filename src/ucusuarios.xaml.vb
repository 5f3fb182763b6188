Imports bdGestionSeltefen
Imports tsWPF

Partial Public Class ucUsuarios
    Inherits tsUserControl


    ''' <summary>
    ''' Context from ObtieneBD, which must run before EstableceDCPrincipal queries it.
    ''' </summary>
    Private bd As gestionseltefenEntities

#Region "Carga de Datos y Propiedades"

    Public Sub New()

        ' Llamada necesaria para el Diseñador.
        InitializeComponent()
        ' Agregue cualquier inicialización después de la llamada a InitializeComponent().

    End Sub

    Public Overrides ReadOnly Property idRegistroAplicacionActual As String
        Get
            Return "Usuarios"
        End Get
    End Property

    Public Overrides ReadOnly Property DescripcionRegistro As String
        Get
            Return "Usuarios"
        End Get
    End Property

    Public Overrides ReadOnly Property NombreTablaBase As String
        Get
            Return "usuarios"
        End Get
    End Property

    Public Overrides Sub EstableceDataContextSecundarios(Optional Background As Boolean = False)

    End Sub

    Public Overrides Sub EstableceTitulo()
        Me.docpanel.Caption = "Usuarios"
    End Sub

    ''' <summary>
    ''' Unlike ucUsuario, no search control type is set here.
    ''' </summary>
    Public Overrides Sub Cargado()
    End Sub

    Public Overrides Function EstableceDCPrincipal(Optional Background As Boolean = False, Optional FuerzaNuevo As Boolean = False, Optional Refrescar As Boolean = False) As tsWPF.Comun.EstadosAplicacion

        Try

            ' The query is deferred, so the grid enumerates it against bd when bound; it has no
            ' filter, so every user row is listed.
            Dim usuarios As IQueryable(Of usuarios) = (From u In bd.usuarios Select u)
            DataContext = usuarios
            gc.ItemsSource = usuarios


        Catch ex As Exception
            ' The splash screen is closed first so the error message is not hidden behind it.
            If DevExpress.Xpf.Core.DXSplashScreen.IsActive Then
                DevExpress.Xpf.Core.DXSplashScreen.Close()
            End If
            DevExpress.Xpf.Core.DXMessageBox.Show(ex.Message, "Error")
        End Try

    End Function

    Public Overrides Function ObtieneBD() As Object
        bd = gestionseltefenEntities.NuevoContexto(False, False, True, Nothing, True, Nothing)
        Return bd
    End Function

    Public Overrides Function ObtienePermisos() As tsWPF.Permisos

        ' List access is checked under "AP.USUARIOS", unlike the "AP.PERMISOS" key the detail form
        ' uses.
        Return Utilidades.ObtienePermisos(bd, "AP.USUARIOS", Utilidades.dsc.idUsuario)

    End Function


#End Region

#Region "Funciones específicas"

    Private Sub ucUsuarios_BotonNuevoPulsado() Handles Me.BotonNuevoPulsado

        ' A ucUsuario built without an id starts in the Nuevo state.
        FuncionesDinamicas.AbrirAp(New ucUsuario, "")

    End Sub


    Private Sub ucUsuarios_Enlazar(Celda As DevExpress.Xpf.Grid.EditGridCellData, Defecto As Boolean) Handles Me.Enlazar

        ' CurrentItem is read late-bound, so the focused grid row must expose idUsuario; that id
        ' opens the matching user in a detail form.
        Dim idUsuario As Integer = gc.CurrentItem.idUsuario
        FuncionesDinamicas.AbrirAp(New ucUsuario(idUsuario), "")

    End Sub


#End Region

End Class
