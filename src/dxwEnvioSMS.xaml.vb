' A dialog for writing a message. The constructor stores the message count and the optional
' starting text, and Loaded copies them into the editors. Accept stores the text in _Mensaje and
' closes with True.
Imports System.Data.Entity
Imports System.Windows
Imports bdGestionSeltefen.Utilidades
Imports PKICOAS
Imports tsl5.Extensiones

Public Class dxwEnvioSMS

    ''' <summary>
    ''' Filled only on acceptance, so after a cancel it remains Nothing.
    ''' </summary>
    Friend _Mensaje As String
    Friend _NumeroMensajes As Integer
    Friend _MensajeInicial As String
    Private _bd As bdGestionSeltefen.gestionseltefenEntities

    Private Sub dxwEnvioSMS_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        teMensaje.EditValue = _MensajeInicial
        teNumeroMensajes.EditValue = _NumeroMensajes
        teMensaje.Focus()
    End Sub

    Public Sub New(NumeroMensajes As Integer, Optional MensajeInicial As String = "")

        ' Kept in fields because the editors are only filled in Loaded.
        _NumeroMensajes = NumeroMensajes
        _MensajeInicial = MensajeInicial
        ' Llamada necesaria al diseñador.
        InitializeComponent()

        ' Agregue cualquier inicialización después de la llamada a InitializeComponent().

    End Sub

    Private Sub btCancelar_Click(sender As Object, e As RoutedEventArgs)
        DialogResult = False
        Close()
    End Sub

    Private Sub btAceptar_Click(sender As Object, e As RoutedEventArgs)
        Try
            ' Only Nothing or an empty string is refused, and the text is stored without trimming.
            If teMensaje.EditValue IsNot Nothing AndAlso teMensaje.EditValue.ToString <> "" Then
                _Mensaje = teMensaje.EditValue.ToString()
                DialogResult = True
                Close()
            Else
                DevExpress.Xpf.Core.DXMessageBox.Show("El Mensaje es obligatorio", "Atención")
            End If
        Catch ex As Exception
            ' The exception is recorded through GeneraRegistroCorreoExcepcion before the user sees
            ' the message.
            GeneraRegistroCorreoExcepcion(ex, "ddxwEnvioSMS_Aceptar_click", False, Nothing)
            DevExpress.Xpf.Core.DXMessageBox.Show(ex.Message, "Error")
        End Try
    End Sub


End Class
