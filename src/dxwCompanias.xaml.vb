Imports DevExpress.Xpf.Core
Imports System.Windows
Public Class dxwCompanias
    ''' <summary>
    ''' Database context given to the constructor; the Loaded handler reads the companies from it,
    ''' so it has to be set before the window loads.
    ''' </summary>
    Friend _bd As bdGestionSeltefen.gestionseltefenEntities
    ''' <summary>
    ''' Holds the chosen company's Nombre; it is set only when the dialog is accepted with a row
    ''' selected.
    ''' </summary>
    Friend Cia As String
    Private Sub btAceptar_Click(sender As Object, e As RoutedEventArgs)
        ' With no current row the click does nothing and the window stays open; the Enter key and
        ' a double-click both come through here as well.
        If gc.CurrentItem IsNot Nothing Then
            Dim c = CType(gc.CurrentItem, bdGestionSeltefen.companias)
            Cia = c.Nombre
            DialogResult = True
            Me.Close()
        End If
    End Sub

    Private Sub btCancelar_Click(sender As Object, e As RoutedEventArgs)
        DialogResult = False
        Me.Close()
    End Sub

    Private Sub dxw_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        Try
            ' All companies are loaded into memory, sorted by Nombre. Focus goes to the grid's
            ' search box so typing filters the list straight away.
            gc.ItemsSource = _bd.companias.OrderBy(Function(x) x.Nombre).ToList
            gc.View.SearchControl.Focus()
        Catch ex As Exception
            FuncionesDinamicas.ErrorNoControladoAp("dxwCompanias_loaded", ex)
            DXMessageBox.Show(ex.Message, "Error")
        Finally
            ' Closes any splash screen still showing, whether the load worked or failed.
            If DXSplashScreen.IsActive Then
                DXSplashScreen.Close()
            End If
        End Try
    End Sub
    Public Sub New(bd As bdGestionSeltefen.gestionseltefenEntities)
        InitializeComponent()
        _bd = bd
    End Sub

    Private Sub dxw_PreviewKeyDown(sender As Object, e As Input.KeyEventArgs) Handles Me.PreviewKeyDown
        If e.Key = Input.Key.Enter Then
            btAceptar_Click(Nothing, Nothing)
        End If

    End Sub

    Private Sub tv_MouseDoubleClick(sender As Object, e As Input.MouseButtonEventArgs) Handles tv.MouseDoubleClick
        btAceptar_Click(Nothing, Nothing)
    End Sub
End Class
