' A dialog that shows a list of CamposAActualizar rows, passed in by the caller, in a grid. The
' list is stored before InitializeComponent and bound to the grid on Loaded. Accept closes with
' True only while the grid has a current item. Pressing Enter anywhere in the window runs the same
' check.
Imports System.Data.Entity
Imports System.Windows
Imports System.Windows.Controls
Imports DevExpress.Mvvm

Partial Public Class dxwCamposAActualizar
    Private _Campos As List(Of CamposAActualizar)

    Private Sub btAceptar_Click(sender As Object, e As RoutedEventArgs)
        ' With no current row the click does nothing, and the window stays open.
        If gc.CurrentItem IsNot Nothing Then
            DialogResult = True
            Close()
        End If
    End Sub

    Private Sub btCancelar_Click(sender As Object, e As RoutedEventArgs)
        DialogResult = False
        Close()
    End Sub

    Private Sub dxw_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        Try
            gc.ItemsSource = _Campos
            gc.View.SearchControl.Focus()
        Catch ex As Exception
            FuncionesDinamicas.ErrorNoControladoAp("dxwcamposaactualizar_loaded", ex)
            DevExpress.Xpf.Core.DXMessageBox.Show(ex.Message, "Error")
        Finally
            ' Runs on success and on failure alike, so a splash screen left active before the
            ' dialog opened is always closed.
            If DevExpress.Xpf.Core.DXSplashScreen.IsActive Then DevExpress.Xpf.Core.DXSplashScreen.Close()
        End Try
    End Sub

    Public Sub New(Campos As List(Of CamposAActualizar))
        _Campos = Campos
        ' Llamada necesaria al Diseñador.
        InitializeComponent()
    End Sub

    Private Sub dxw_PreviewKeyDown(sender As Object, e As Input.KeyEventArgs) Handles Me.PreviewKeyDown
        ' The preview event fires before child controls handle Return; passing Nothing works
        ' because the accept handler never reads its arguments.
        If e.Key = Input.Key.Return Then btAceptar_Click(Nothing, Nothing)
    End Sub
End Class

''' <summary>
''' One grid row: the Actualizar flag plus the field's display name and code.
''' </summary>
Public Class CamposAActualizar
    Public Property Actualizar As Boolean
    Public Property NombreCampo As String
    Public Property CodigoCampo As String
End Class
