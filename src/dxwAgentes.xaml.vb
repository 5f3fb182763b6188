' Lets the user pick one agent from a searchable grid and returns that agent's idAgente to the
' caller, with DialogResult set to True. The caller passes in the entity context, and the Loaded
' handler uses it to fill the grid. The Enter key and a double-click both go through the same
' accept handler as the button, so every way of confirming follows one path.
Imports DevExpress.Xpf.Core
Imports System.Windows
Imports System.Windows.Input

Imports DevExpress.Spreadsheet
Imports DevExpress.Xpf.Printing
Imports DevExpress.Xpf.Grid
Imports DevExpress.Xpf.Grid.GridWizard
Imports tsWPF
Imports DevExpress.XtraReports.UI
Imports DevExpress.Xpf.Editors
Imports DevExpress.Xpf.RichEdit
Imports DevExpress.Office.Utils
Imports DevExpress.Xpf.Spreadsheet
Imports System.Timers

Public Class dxwAgentes

    ''' <summary>
    ''' Context supplied by the caller; it is only read here, in the Loaded handler.
    ''' </summary>
    Private _bd As bdGestionSeltefen.gestionseltefenEntities
    ''' <summary>
    ''' Read by the caller after ShowDialog returns True; it is left at 0 when the dialog is
    ''' cancelled.
    ''' </summary>
    Public idAgente As Integer

    Private Sub btAceptar_Click(sender As Object, e As RoutedEventArgs)
        ' With no current row, nothing happens and the window stays open, so Enter or a
        ' double-click on an empty grid is ignored.
        If gc.CurrentItem IsNot Nothing Then
            Dim item As bdGestionSeltefen.agentes = gc.CurrentItem
            idAgente = item.idAgente
            Me.DialogResult = True
            Me.Close()
        End If
    End Sub

    Private Sub btCancelar_Click(sender As Object, e As RoutedEventArgs)
        Me.DialogResult = False
        Me.Close()
    End Sub

    Private Sub dxwAgentes_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        Try
            ' Shows only agents whose FechaBaja has no value, sorted by Nombre, and ToList runs
            ' the query here inside the Try.
            gc.ItemsSource = _bd.agentes.Where(Function(x) x.FechaBaja.HasValue = False).OrderBy(Function(x) x.Nombre).ToList
            gc.View.SearchControl.Focus()
        Catch ex As Exception
            ErrorNoControladoAp("dxwmunicipios_loaded", ex)
            DXMessageBox.Show(ex.Message(), "Error")
        Finally
            ' Closes a splash screen the caller may have opened before showing this dialog,
            ' whether loading succeeded or not.
            If DXSplashScreen.IsActive Then DXSplashScreen.Close()
        End Try
    End Sub

    Public Sub New(bd As bdGestionSeltefen.gestionseltefenEntities)
        ' Llamada necesaria para diseñador.
        InitializeComponent()

        ' Agregue cualquier inicialización después de la llamada a InitializeComponent().
        _bd = bd
    End Sub

    ''' <summary>
    ''' PreviewKeyDown sees Enter before child controls do, including while typing in the search
    ''' box.
    ''' </summary>
    Private Sub dxw_PreviewKeyDown(sender As Object, e As KeyEventArgs) Handles Me.PreviewKeyDown
        If e.Key = Key.Enter Then
            btAceptar_Click(Nothing, Nothing)
        End If
    End Sub

    Private Sub tv_MouseDoubleClick(sender As Object, e As MouseButtonEventArgs) Handles tv.MouseDoubleClick
        btAceptar_Click(Nothing, Nothing)
    End Sub

End Class
