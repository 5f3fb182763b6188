' Modal picker that lists the enumeration records of one group and returns the chosen record's
' description. The caller passes the data context and the group name, shows the window as a
' dialog, and reads Descripcion when the result is True. The Enter key and a grid double click
' both go through the same accept path as the button.
Imports System.Windows
Imports System.Windows.Input
Imports DevExpress.Xpf.Core
Imports tsWPF
Imports bdGestionSeltefen

Public Class dxwDescripcionesSiniestros
    Friend _bd As gestionseltefenEntities
    Friend _GrupoDescripcionSiniestro As String
    Friend Descripcion As String

    Public Sub New(bd As gestionseltefenEntities, GrupoDescripcionSiniestro As String)
        InitializeComponent()
        _GrupoDescripcionSiniestro = GrupoDescripcionSiniestro
        _bd = bd
    End Sub

    Private Sub btAceptar_Click(sender As Object, e As RoutedEventArgs)
        ' With no row selected nothing is set and the window stays open, so a True dialog result
        ' always comes with Descripcion filled.
        If gc.CurrentItem IsNot Nothing Then
            Dim l As enumeraciones = CType(gc.CurrentItem, enumeraciones)
            Me.Descripcion = l.Descripcion
            Me.DialogResult = True
            Me.Close()
        End If
    End Sub
    Private Sub btCancelar_Click(sender As Object, e As RoutedEventArgs)
        Me.DialogResult = False
        Me.Close()
    End Sub

    Private Sub dxw_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        Try
            ' Filters on the group name through the navigation to the group record, and ToList
            ' runs the query once so the grid binds to an in-memory list.
            gc.ItemsSource = _bd.enumeraciones.Where(Function(x) x.gruposenumeraciones.Grupo = _GrupoDescripcionSiniestro).ToList
            tv.SearchControl.Focus()

        Catch ex As Exception
            FuncionesDinamicas.ErrorNoControladoAp("dxwDescripcionesSiniestros", ex)
            DXMessageBox.Show(ex.Message, "Error")
        Finally
            ' Closes a splash screen if one is active, whether loading succeeded or failed.
            If DXSplashScreen.IsActive Then DXSplashScreen.Close()
        End Try
    End Sub

    Private Sub dxw_PreviewKeyDown(sender As Object, e As KeyEventArgs) Handles Me.PreviewKeyDown
        ' Passes Nothing for both arguments, which the accept handler never reads.
        If e.Key = Key.Enter Then btAceptar_Click(Nothing, Nothing)
    End Sub

    Private Sub tv_MouseDoubleClick(sender As Object, e As MouseButtonEventArgs) Handles tv.MouseDoubleClick
        btAceptar_Click(Nothing, Nothing)
    End Sub
End Class
