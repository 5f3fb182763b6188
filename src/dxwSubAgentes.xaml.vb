' A modal picker that lists the subagents of one agent and returns the chosen one's idSubagente in
' idSubAgente. The constructor records the agent id. Loaded filters subagentes.ListaSubAgentes by
' that id into the grid and focuses the search box. The accept button, Enter and a double click
' all run btAceptar_Click.
Imports DevExpress.Xpf.Core
Imports DevExpress.Xpf.Grid
Imports bdGestionSeltefen
Imports System.Windows.Input

Public Class dxwSubAgentes
    Private _bd As gestionseltefenEntities
    Private _idAgente As Integer

    ''' <summary>
    ''' This stays 0 unless a row is accepted, so callers should check DialogResult before using it.
    ''' </summary>
    Public idSubAgente As Integer

    Private Sub btAceptar_Click(sender As Object, e As Windows.RoutedEventArgs)
        If gc.CurrentItem IsNot Nothing Then
            Dim subAgente As subagentes = gc.CurrentItem
            idSubAgente = subAgente.idSubagente
            Me.DialogResult = True
            Me.Close()
        End If
    End Sub
    Private Sub btCancelar_Click(sender As Object, e As Windows.RoutedEventArgs)
        Me.DialogResult = False
        Me.Close()
    End Sub
    Private Sub dxwMunicipios_Loaded(sender As Object, e As Windows.RoutedEventArgs) Handles Me.Loaded
        Try
            Try
                ' ToList copies the filtered rows, so the grid shows a snapshot taken at load
                ' time. If no subagent matches, the grid is empty and accept does nothing.
                gc.ItemsSource = (From c In subagentes.ListaSubAgentes Where c.idAgente = _idAgente).ToList
                gc.View.SearchControl.Focus()
            Catch ex As Exception
                ErrorNoControladoAp("dxwMunicipios_Loaded", ex)
                DXMessageBox.Show(ex.Message, "Error")
            End Try
        Finally
            ' The splash screen is closed even when loading fails.
            If DXSplashScreen.IsActive Then DXSplashScreen.Close()
        End Try
    End Sub
    Public Sub New(bd As gestionseltefenEntities, ByVal idAgente As Integer)
        ' Llamada necesaria al diseñador.
        InitializeComponent()
        _idAgente = idAgente
        _bd = bd
        ' Agregue cualquier inicialización después de la llamada a InitializeComponent().
    End Sub

    Private Sub dxw_PreviewKeyDown(sender As Object, e As KeyEventArgs) Handles Me.PreviewKeyDown
        If e.Key = Key.Enter Then
            ' Sender and args are passed as Nothing because btAceptar_Click reads neither of them.
            btAceptar_Click(Nothing, Nothing)
        End If
    End Sub

    Private Sub tv_MouseDoubleClick(sender As Object, e As MouseButtonEventArgs) Handles tv.MouseDoubleClick
        btAceptar_Click(Nothing, Nothing)
    End Sub
End Class
