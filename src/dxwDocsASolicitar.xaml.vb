' Shows a dialog listing the documents tied to one ramo id, lets the user pick some, and hands
' back their ids. The constructor stores the data context and the ramo id, and the Loaded handler
' queries and binds them to the grid. The accept button and the Enter key share one path that
' checks the selection, fills ldSel and closes with DialogResult True.
Imports System.Windows
Imports System.Windows.Input
Imports DevExpress.Xpf.Core
Imports bdGestionSeltefen

Public Class dxwDocsASolicitar
    Friend ldSel As List(Of Integer)
    Dim _bd As gestionseltefenEntities
    Dim _idRamo As Integer
    Private Seleccionados As List(Of Integer)

    Private Sub btAceptar_Click(sender As Object, e As RoutedEventArgs)

        If gc.ElementosSeleccionados.Count = 0 Then
            DXMessageBox.Show("Debe seleccionar algún documento o pulsar en cancelar", "Atención")
        Else
            ' ldSel is filled only on this path, so callers should read it only after the dialog
            ' returns True.
            ldSel = (From x As DocumentosASolicitar In gc.ElementosSeleccionados Select x.idDocumento).ToList
            Me.DialogResult = True
            Me.Close()

        End If

    End Sub

    Private Sub btCancelar_Click(sender As Object, e As RoutedEventArgs)

        Me.DialogResult = False
        Me.Close()

    End Sub
    Private Sub dxw_Loaded(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles MyBase.Loaded
        Try
            ' Each row takes its visible text from the related enumeraciones description. The
            ' context belongs to the caller and is not disposed here.
            Dim ld As List(Of DocumentosASolicitar) = (From x In _bd.documentosasolicitar Where x.idRamo = _idRamo Select New DocumentosASolicitar With {.Documento = x.enumeraciones.Descripcion, .idDocumento = x.idDocumento}).ToList
            gc.ItemsSource = ld
            gc.View.SearchControl.Focus()
        Catch ex As Exception
            FuncionesDinamicas.ErrorNoControladoAp("dxwDocsASolicitar_loaded", ex)
            DXMessageBox.Show(ex.Message, "Error")
        Finally
            ' Closes any splash screen left open by the caller, whether loading succeeded or
            ' failed.
            If DXSplashScreen.IsActive Then DXSplashScreen.Close()
        End Try
    End Sub
    Public Sub New(bd As gestionseltefenEntities, idRamo As Integer)

        _bd = bd
        _idRamo = idRamo
        ' Llamada necesaria para el diseñador.
        InitializeComponent()
    End Sub

    Private Sub dxw_PreviewKeyDown(sender As Object, e As KeyEventArgs) Handles Me.PreviewKeyDown
        If e.Key = Key.Enter Then
            ' Enter anywhere in the window acts like the accept button, including the
            ' empty-selection warning.
            btAceptar_Click(Nothing, Nothing)
        End If
    End Sub


End Class

Public Class DocumentosASolicitar
    Public Property idDocumento As Integer
    Public Property Documento As String
End Class
