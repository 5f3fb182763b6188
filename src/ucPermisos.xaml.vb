' Shows the permission records in a grid and opens a ucPermiso editor, either for the selected row
' or for a new record. The bd context is assigned only in ObtieneBD, so EstableceDCPrincipal and
' ObtienePermisos rely on that call having run first. The user's access to the screen comes from
' their rights on "AP.ADMINISTRADOR".
Imports System.Data.Entity
Imports System.Linq.Dynamic
Imports tsWPF
Imports bdGestionSeltefen
Imports DevExpress.Xpf.Docking
Imports tsWPF.Comun
Imports DevExpress.Xpf.Core
Imports tsWPF.DXRoutedEventArgs

Public Class ucPermisos
    Inherits tsUserControl

    ''' <summary>
    ''' Shared by the listing query and the permission lookup, and replaced each time ObtieneBD
    ''' runs.
    ''' </summary>
    Private bd As gestionseltefenEntities
    Public Sub New()
        InitializeComponent()
    End Sub

    Public Overrides ReadOnly Property idRegistroAplicacionActual As String
        Get
            Return "Permisos"
        End Get
    End Property
    Public Overrides ReadOnly Property DescripcionRegistro As String
        Get
            Return "Permisos"
        End Get
    End Property

    Public Overrides ReadOnly Property NombreTablaBase As String
        Get
            Return "permisos"
        End Get
    End Property

    Public Overrides Sub EstableceDataContextSecundarios(Optional Background As Boolean = False)
    End Sub
    Public Overrides Sub EstableceTitulo()
        docpanel.Caption = "Permisos"
    End Sub
    Public Overrides Sub Cargado()
    End Sub


    Private Sub ucPermisos_Enlazar(ByVal Celda As DevExpress.Xpf.Grid.EditGridCellData, Defecto As Boolean) Handles Me.Enlazar
        ' Takes the key from the grid's current row, not from the Celda argument.
        Dim id As Integer = gc.CurrentItem.idPermiso
        AbrirAp(New ucPermiso(id), "")
    End Sub
    Private Sub ucPermisos_BotonNuevoPulsado() Handles Me.BotonNuevoPulsado
        AbrirAp(New ucPermiso(Nothing), "")
    End Sub

    Public Overrides Function EstableceDCPrincipal(Optional Background As Boolean = False, Optional FuerzaNuevo As Boolean = False, Optional Refrescar As Boolean = False) As EstadosAplicacion
        Try
            ' The query covers the whole table with no filter, and the DataContext and the grid
            ' share the same query object.
            Dim dc = From r In bd.permisos
            DataContext = dc
            gc.ItemsSource = dc

            Return EstadosAplicacion.listado
        Catch ex As Exception
            If DXSplashScreen.IsActive Then
                DXSplashScreen.Close()
            End If
            DXMessageBox.Show(ex.Message, "Error")
        End Try
    End Function


    Public Overrides Function ObtieneBD() As Object
        bd = gestionseltefenEntities.NuevoContexto(False, False, True, Nothing, True, Nothing)
        Return bd
    End Function

    Public Overrides Function ObtienePermisos() As tsWPF.Permisos

        ' Rights are checked under the administrator key for the current session user, not under
        ' "Permisos".
        Return Utilidades.ObtienePermisos(bd, "AP.ADMINISTRADOR", Utilidades.dsc.idUsuario)
    End Function


End Class
