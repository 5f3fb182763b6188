' Collects a date range and one agent from the user, then exposes them through public fields once
' the dialog is accepted. The caller's constructor arguments prefill the two dates and supply the
' agent list, and the accept handler copies the editor values back without checking them.
Imports DevExpress.Xpf.Core
Imports System.Windows

Public Class dxwIntervaloFechasAgente
    Public NombreFichero As String
    Public FechaInicial As Nullable(Of Date)
    Public FechaFinal As Nullable(Of Date)
    Public idAgente As Integer

    ''' <summary>
    ''' The parameterless constructor leaves the agent list empty; this one fills the combo and the
    ''' dates.
    ''' </summary>
    Public Sub New(Agentes As List(Of bdGestionSeltefen.agentes), Optional FechaInicio As Nullable(Of Date) = Nothing, Optional FechaFin As Nullable(Of Date) = Nothing, Optional Titulo As String = "Introduzca Datos")

        ' Llamada necesaria para diseñador.
        InitializeComponent()

        ' Agregue cualquier inicialización después de la llamada a InitializeComponent().
        Me.Title = Titulo
        deFechaInicial.EditValue = FechaInicio
        deFechaFinal.EditValue = FechaFin
        cbAgente.ItemsSource = Agentes
    End Sub
    Public Sub New()

        ' Llamada necesaria para diseñador.
        InitializeComponent()

        ' Agregue cualquier inicialización después de la llamada a InitializeComponent().
    End Sub

    Private Sub btCancelar_Click(sender As Object, e As RoutedEventArgs)
        Me.DialogResult = False
        Me.Close()
    End Sub

    Private Sub btAceptar_Click(sender As Object, e As RoutedEventArgs)
        Try
            ' Any editor value that is not a date makes this assignment throw, and the Catch then
            ' reports it.
            FechaInicial = deFechaInicial.EditValue
            FechaFinal = deFechaFinal.EditValue
            ' The test is on the control, not its value, so an empty selection reaches
            ' CInt(Nothing), which yields 0.
            If cbAgente IsNot Nothing Then idAgente = CInt(cbAgente.EditValue)
            Me.DialogResult = True
            Me.Close()
        Catch ex As Exception
            ErrorNoControladoAp("dxwIntervaloFechasAgente", ex)
            DXMessageBox.Show(ex.Message(), "Error")
        End Try

    End Sub
End Class
