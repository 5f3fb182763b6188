Imports DevExpress.Xpf.Core
Imports System.Windows
Imports System.Windows.Input

''' <summary>
''' Picker window for model entries: it lists every row of asientosmodelos and, when it closes with
''' DialogResult True, the caller reads the chosen id from idAsientoModelo.
''' </summary>
Public Class dxwAsientosModelo

    Private _bd As bdGestionSeltefen.gestionseltefenEntities
    ''' <summary>
    ''' Written only when a row is accepted, so after Cancelar or closing the window it keeps its
    ''' earlier value, 0 by default.
    ''' </summary>
    Public idAsientoModelo As Integer

    Private Sub btAceptar_Click(sender As Object, e As RoutedEventArgs)
        ' With no current row nothing happens and the window stays open, so Enter or a
        ' double-click on an empty grid is ignored.
        If gc.CurrentItem IsNot Nothing Then
            Dim item As bdGestionSeltefen.asientosmodelos = gc.CurrentItem
            idAsientoModelo = item.idAsientoModelo
            Me.DialogResult = True
            Me.Close()
        End If
    End Sub

    Private Sub btCancelar_Click(sender As Object, e As RoutedEventArgs)
        Me.DialogResult = False
        Me.Close()
    End Sub

    Private Sub dxwAsientosModelo_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        Try
            gc.ItemsSource = _bd.asientosmodelos.OrderBy(Function(x) x.Descripcion).ToList
            gc.View.SearchControl.Focus()
        Catch ex As Exception
            ErrorNoControladoAp("dxwAsientosModelo_loaded", ex)
            DXMessageBox.Show(ex.Message(), "Error")
        Finally
            ' Any splash screen still showing is closed whether loading worked or failed.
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
    ''' Enter anywhere in the window takes the same path as the Aceptar button.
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
