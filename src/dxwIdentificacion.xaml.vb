Imports System.Windows
Imports DevExpress.Xpf.Core

Public Class dxwIdentificacion
    Friend Version As String
    ' Stays True unless Aceptar is pressed, so closing the window counts as cancelling.
    Friend Cancelar As Boolean = True

    Private Sub dxwIdentificacion_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        tbVersion.Text = Version
        teUsuario.Focus()
    End Sub

    Public Sub New()

        ' Llamada necesaria al diseñador.
        InitializeComponent()

    End Sub

    Private Sub btCancelar_Click(sender As Object, e As RoutedEventArgs)
        Cancelar = True
        DialogResult = False
        Close()
    End Sub

    Private Sub btAceptar_Click(sender As Object, e As RoutedEventArgs)
        ' The caller reads both values with ToString, so neither may be left empty.
        If teUsuario.EditValue Is Nothing OrElse teUsuario.EditValue.ToString = "" OrElse pbeContrasenna.EditValue Is Nothing OrElse pbeContrasenna.EditValue.ToString = "" Then
            DXMessageBox.Show("El usuario y la contraseña son obligatorios", "Atención")
            Exit Sub
        End If
        Cancelar = False
        DialogResult = True
        Close()
    End Sub

End Class
