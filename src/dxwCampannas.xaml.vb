' A modal picker that shows a supplied list of enumeraciones in a grid and hands back a campaign
' description in Campaña. The constructor stores the list, and Loaded binds it to the grid and
' focuses the search box. The accept button, Enter and a double click all run btAceptar_Click,
' which takes the current row's Descripcion. btNueva_Click instead takes free text from an input
' box. Either way the window closes with DialogResult True, and callers read Campaña only in that
' case.
Imports DevExpress.Xpf.Core
Imports DevExpress.Xpf.Grid
Imports System.Windows.Input
Imports bdGestionSeltefen

Public Class dxwCampannas
    Friend _le As List(Of enumeraciones)
    Friend Campaña As String

    Private Sub btAceptar_Click(sender As Object, e As Windows.RoutedEventArgs)
        ' With no current row nothing happens: the window stays open and DialogResult is left
        ' unset.
        If gc.CurrentItem IsNot Nothing Then
            Dim dato As enumeraciones = gc.CurrentItem
            Campaña = dato.Descripcion
            Me.DialogResult = True
            Me.Close()
        End If
    End Sub
    Private Sub btCancelar_Click(sender As Object, e As Windows.RoutedEventArgs)
        Me.DialogResult = False
        Me.Close()
    End Sub
    Private Sub dxw_Loaded(sender As Object, e As Windows.RoutedEventArgs) Handles Me.Loaded
        Try
            Try
                gc.ItemsSource = _le
                gc.View.SearchControl.Focus()
            Catch ex As Exception
                ErrorNoControladoAp("dxwCampanna", ex)
                DXMessageBox.Show(ex.Message, "Error")
            End Try
        Finally
            ' Runs whether or not binding failed, so a splash screen left open by the caller is
            ' always closed.
            If DXSplashScreen.IsActive Then DXSplashScreen.Close()
        End Try
    End Sub

    Sub New(le As List(Of enumeraciones))
        ' Llamada necesaria al diseñador.
        InitializeComponent()
        _le = le
        ' Agregue cualquier inicialización después de la llamada a InitializeComponent().
    End Sub
    Private Sub dxw_PreviewKeyDown(sender As Object, e As KeyEventArgs) Handles Me.PreviewKeyDown
        ' PreviewKeyDown tunnels from the window first, so Enter typed inside the search box also
        ' accepts the current row.
        If e.Key = Key.Enter Then
            btAceptar_Click(Nothing, Nothing)
        End If
    End Sub

    Private Sub tv_MouseDoubleClick(sender As Object, e As MouseButtonEventArgs) Handles tv.MouseDoubleClick
        btAceptar_Click(Nothing, Nothing)
    End Sub

    Private Sub btNueva_Click(sender As Object, e As Windows.RoutedEventArgs)
        Dim inputBox As New tsWPF.tsInputBox("Descripción Campaña", "", 20)
        ' The typed text is not checked against the list, so Campaña can hold a description the
        ' grid never showed.
        If inputBox.ShowDialog Then
            Campaña = inputBox.Valor
            Me.DialogResult = True
            Me.Close()
        End If
    End Sub
End Class
