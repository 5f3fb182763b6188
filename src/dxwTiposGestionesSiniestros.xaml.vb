' Shows a modal picker of tiposgestionsiniestros rows queried from a caller-supplied entity
' context and returns the selected row's idTipoGestionSiniestro in idTipoGestion. The constructor
' keeps the context. Loaded runs the query, binds the results to gc and focuses the search box.
' Aceptar, Enter or a double-click on tv all route through btAceptar_Click, which sets
' DialogResult True only when a row is current.
Imports System.Data.Objects.SqlClient
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports DevExpress.Xpf.Core
Imports bd = bdGestionSeltefen

Public Class dxwTiposGestionesSiniestros

    ''' <summary>
    ''' This window neither creates nor disposes the context, so its lifetime belongs to the caller.
    ''' </summary>
    Friend _bd As bd.gestionseltefenEntities

    ''' <summary>
    ''' Stays 0 unless a row is accepted.
    ''' </summary>
    Friend idTipoGestion As Integer

    Private Sub btAceptar_Click(sender As Object, e As RoutedEventArgs)

        With gc
            If .CurrentItem IsNot Nothing Then

                With CType(.CurrentItem, bd.tiposgestionsiniestros)
                    idTipoGestion = .idTipoGestionSiniestro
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
                ' Include loads each row's related enumeraciones in the same query, and rows whose
                ' Codigo is FESTRO, REAPERTURA or FIN are left out. ToList runs the query here,
                ' inside the Try, so database errors are logged and shown rather than surfacing
                ' later in the grid.
                .ItemsSource = _bd.tiposgestionsiniestros.Include("enumeraciones").Where(Function(x) x.Codigo <> "FESTRO" And x.Codigo <> "REAPERTURA" And x.Codigo <> "FIN").ToList
                .View.SearchControl.Focus()
            End With

        Catch ex As Exception
            FuncionesDinamicas.ErrorNoControladoAp("dxwTiposGestionSiniestros", ex)
            DXMessageBox.Show(ex.Message, "Error")
        Finally
            ' Closes any active splash screen whether the query succeeded or not.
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
            ' Enter anywhere in the window accepts the current row, the same as the Aceptar
            ' button.
            btAceptar_Click(Nothing, Nothing)
        End If
    End Sub

    Private Sub tv_MouseDoubleClick(sender As Object, e As MouseButtonEventArgs) Handles tv.MouseDoubleClick
        btAceptar_Click(Nothing, Nothing)
    End Sub
End Class
