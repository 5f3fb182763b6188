' Shows a modal picker of enumeraciones rows whose group's Grupo is "TIPP", read through a
' caller-supplied entity context, and returns the selected row's idEnumeracion in idTipoPago. The
' constructor keeps the context. Loaded queries and binds the rows to gc and focuses the search
' box. Aceptar, Enter or a double-click on tv all reach btAceptar_Click, which sets DialogResult
' True only when a row is current.
Imports System.Data.Objects.SqlClient
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports DevExpress.Xpf.Core
Imports bd = bdGestionSeltefen

Public Class dxwTiposPago

    Friend _bd As bd.gestionseltefenEntities

    ''' <summary>
    ''' Stays 0 unless a row is accepted.
    ''' </summary>
    Friend idTipoPago As Integer

    Private Sub btAceptar_Click(sender As Object, e As RoutedEventArgs)

        With gc
            If .CurrentItem IsNot Nothing Then

                ' The cast holds because ItemsSource is always the enumeraciones list bound in
                ' Loaded.
                With CType(.CurrentItem, bd.enumeraciones)
                    idTipoPago = .idEnumeracion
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
                ' The filter goes through the gruposenumeraciones navigation property, so the
                ' group is matched inside the database query. ToList executes it within the Try,
                ' so failures reach the Catch.
                .ItemsSource = _bd.enumeraciones.Where(Function(x) x.gruposenumeraciones.Grupo = "TIPP").ToList
                .View.SearchControl.Focus()
            End With

        Catch ex As Exception
            FuncionesDinamicas.ErrorNoControladoAp("dxwTiposPago", ex)
            DXMessageBox.Show(ex.Message, "Error")
        Finally
            If DXSplashScreen.IsActive Then DXSplashScreen.Close()
        End Try
    End Sub

    Sub New(bd As bd.gestionseltefenEntities)

        ' Llamada necesaria para el diseñador.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

        _bd = bd
    End Sub

    Private Sub dxw_PreviewKeyDown(sender As Object, e As KeyEventArgs) Handles Me.PreviewKeyDown
        If e.Key = Key.Enter Then
            btAceptar_Click(Nothing, Nothing)
        End If
    End Sub

    Private Sub tv_MouseDoubleClick(sender As Object, e As MouseButtonEventArgs) Handles tv.MouseDoubleClick
        btAceptar_Click(Nothing, Nothing)
    End Sub
End Class
