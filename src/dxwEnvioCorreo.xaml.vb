' A mail-composition dialog. The constructor stores the recipients, copies, subject, body and
' template name, and Loaded puts them into the editors. Aceptar checks the input and writes the
' edited values back into the Friend fields, which the caller reads once the dialog returns True.
' Cancelar returns False and leaves the fields as they were passed in.
Imports System.Windows
Imports bdGestionSeltefen.Utilidades
Imports tsl5.Extensiones

Public Class dxwEnvioCorreo

    Friend _Destinatarios As String
    Friend _CC As String
    Friend _BCC As String
    Friend _Asunto As String
    Friend _Cuerpo As String
    ''' <summary>
    ''' Only decides whether the template row shows; it is never returned to the caller.
    ''' </summary>
    Private _Plantilla As String

    Private Sub dxwEnvioCorreo_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        teDestinatarios.EditValue = _Destinatarios
        teCC.EditValue = _CC
        teBCC.EditValue = _BCC
        teAsunto.EditValue = _Asunto
        teCuerpo.EditValue = _Cuerpo
        tePlantilla.EditValue = _Plantilla
        ' The template row is shown only when the mail carries a merged attachment.
        If _Plantilla.NothingAVacio = "" Then liPlantilla.Visibility = Visibility.Collapsed
        teAsunto.Focus()
    End Sub

    ''' <summary>
    ''' The values are only stored here; the editors receive them in Loaded.
    ''' </summary>
    Public Sub New(Destinatarios As String, CC As String, BCC As String, Asunto As String, Cuerpo As String, Plantilla As String)

        _Destinatarios = Destinatarios
        _CC = CC
        _BCC = BCC
        _Asunto = Asunto
        _Cuerpo = Cuerpo
        _Plantilla = Plantilla
        ' Llamada necesaria al diseñador.
        InitializeComponent()

    End Sub

    Private Sub btCancelar_Click(sender As Object, e As RoutedEventArgs)
        DialogResult = False
        Close()
    End Sub

    Private Sub btAceptar_Click(sender As Object, e As RoutedEventArgs)
        Try
            ' Trimmed before the check, so recipients made only of spaces count as missing. The
            ' subject is checked trimmed but kept untrimmed.
            Dim Destinatarios = If(teDestinatarios.EditValue, "").ToString.Trim
            Dim Asunto = If(teAsunto.EditValue, "").ToString
            If Destinatarios = "" Then
                DevExpress.Xpf.Core.DXMessageBox.Show("El destinatario es obligatorio", "Atención")
            ElseIf Asunto.Trim = "" Then
                DevExpress.Xpf.Core.DXMessageBox.Show("El asunto es obligatorio", "Atención")
            Else
                ' The fields are set before DialogResult, so they are filled whenever the dialog
                ' returns True. Empty copies are returned as "".
                _Destinatarios = Destinatarios
                _CC = If(teCC.EditValue, "").ToString.Trim
                _BCC = If(teBCC.EditValue, "").ToString.Trim
                _Asunto = Asunto
                _Cuerpo = If(teCuerpo.EditValue, "").ToString
                DialogResult = True
                Close()
            End If
        Catch ex As Exception
            ' On failure the dialog stays open with DialogResult unset.
            GeneraRegistroCorreoExcepcion(ex, "dxwEnvioCorreo_Aceptar_click", False, Nothing)
            DevExpress.Xpf.Core.DXMessageBox.Show(ex.Message, "Error")
        End Try
    End Sub

End Class
