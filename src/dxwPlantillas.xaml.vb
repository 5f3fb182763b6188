' Shows a modal picker over a caller-supplied list of bd.Plantillas in the grid gc and hands back
' the chosen row's idPlantilla. The constructor stores the list, and Loaded binds it and focuses
' the grid's search box. The Aceptar button, the Enter key and a double-click on tv all go through
' btAceptar_Click, which sets DialogResult True only when a row is current. The caller reads
' idPlantilla after ShowDialog returns True.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports DevExpress.Xpf.Core
Imports bd = bdGestionSeltefen

Public Class dxwPlantillas

    Friend _lp As List(Of bd.Plantillas)

    ''' <summary>
    ''' Stays 0 unless a row is accepted.
    ''' </summary>
    Friend idPlantilla As Integer

    Private Sub btAceptar_Click(sender As Object, e As RoutedEventArgs)

        With gc
            ' With no current row nothing happens and the window stays open, so Enter on an empty
            ' grid is ignored.
            If .CurrentItem IsNot Nothing Then

                With CType(.CurrentItem, bd.Plantillas)
                    idPlantilla = .idPlantilla
                    DialogResult = True
                    Close()
                End With

            End If
        End With

    End Sub

    Private Sub btCancelar_Click(sender As Object, e As RoutedEventArgs)
        DialogResult = False
        Close()
    End Sub

    Private Sub dxw_Loaded(sender As Object, e As RoutedEventArgs) Handles MyBase.Loaded
        Try

            With gc
                .ItemsSource = _lp
                .View.SearchControl.Focus()
            End With

        Catch ex As Exception
            FuncionesDinamicas.ErrorNoControladoAp("dxwPlantillas", ex)
            DXMessageBox.Show(ex.Message, "Error")
        Finally
            ' Runs whether or not binding failed, so a splash screen that is still active is
            ' closed once the window has loaded.
            If DXSplashScreen.IsActive Then DXSplashScreen.Close()
        End Try
    End Sub

    Sub New(lp As List(Of bd.Plantillas))

        ' Llamada necesaria para el diseñador.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

        _lp = lp

    End Sub

    Private Sub dxw_PreviewKeyDown(sender As Object, e As KeyEventArgs) Handles Me.PreviewKeyDown
        If e.Key = Key.Enter Then
            ' Passing Nothing is harmless because btAceptar_Click never reads its arguments.
            btAceptar_Click(Nothing, Nothing)
        End If
    End Sub

    Private Sub tv_MouseDoubleClick(sender As Object, e As MouseButtonEventArgs) Handles tv.MouseDoubleClick
        btAceptar_Click(Nothing, Nothing)
    End Sub

    Private Sub btNueva_Click(sender As Object, e As RoutedEventArgs)

    End Sub

End Class
