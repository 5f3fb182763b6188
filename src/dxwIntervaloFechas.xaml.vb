Imports DevExpress.Xpf.Core
Imports System.Windows

''' <summary>
''' Dialog asking for a start date and an end date, each of which may be required; the caller reads
''' FechaInicial and FechaFinal after DialogResult True.
''' </summary>
Public Class dxwIntervaloFechas
    Public FechaInicial As Nullable(Of Date)
    Public FechaFinal As Nullable(Of Date)
    Private _FechaInicialObligatoria As Boolean
    Private _FechaFinalObligatoria As Boolean

    Public Sub New(FechaInicio As Nullable(Of Date), FechaFin As Nullable(Of Date), Titulo As String, FechaInicialObligatoria As Boolean, FechaFinalObligatoria As Boolean)

        ' Llamada necesaria para diseñador.
        InitializeComponent()

        ' Agregue cualquier inicialización después de la llamada a InitializeComponent().
        Me.Title = Titulo
        deFechaInicial.EditValue = FechaInicio
        deFechaFinal.EditValue = FechaFin
        _FechaInicialObligatoria = FechaInicialObligatoria
        _FechaFinalObligatoria = FechaFinalObligatoria
    End Sub
    ''' <summary>
    ''' With this constructor both editors start empty, neither date is required, and the window
    ''' keeps the title set in XAML.
    ''' </summary>
    Public Sub New()

        ' Llamada necesaria para diseñador.
        InitializeComponent()

    End Sub

    Private Sub btCancelar_Click(sender As Object, e As RoutedEventArgs)
        Me.DialogResult = False
        Me.Close()
    End Sub

    Private Sub btAceptar_Click(sender As Object, e As RoutedEventArgs)
        Try
            ' Both fields are assigned before the check, so they change even when the check fails
            ' and the dialog stays open.
            FechaInicial = deFechaInicial.EditValue
            FechaFinal = deFechaFinal.EditValue
            ' Unless the caller asked for them, either date may stay Nothing.
            If (_FechaInicialObligatoria AndAlso Not FechaInicial.HasValue) OrElse (_FechaFinalObligatoria AndAlso Not FechaFinal.HasValue) Then
                DXMessageBox.Show("Las fechas son obligatorias", "Atención")
                Exit Sub
            End If
            ' No order between the two dates is checked here; the caller gets them exactly as
            ' entered.
            Me.DialogResult = True
            Me.Close()
        Catch ex As Exception
            ErrorNoControladoAp("dxwIntervaloFechas", ex)
            DXMessageBox.Show(ex.Message(), "Error")
        End Try
    End Sub
End Class
