Imports DevExpress.Xpf.Core
Imports System.Windows

''' <summary>
''' Dialog asking for one date, which may be required; the caller reads Fecha after DialogResult
''' True.
''' </summary>
Public Class dxwFecha
    ''' <summary>
    ''' Nothing when the date editor is left empty and the date is not required.
    ''' </summary>
    Public Fecha As Nullable(Of Date)
    Private _Obligatoria As Boolean

    Public Sub New(FechaInicial As Nullable(Of Date), Titulo As String, Obligatoria As Boolean)

        ' Llamada necesaria para diseñador.
        InitializeComponent()

        ' Agregue cualquier inicialización después de la llamada a InitializeComponent().
        Me.Title = Titulo
        deFecha.EditValue = FechaInicial
        _Obligatoria = Obligatoria
    End Sub

    Private Sub btCancelar_Click(sender As Object, e As RoutedEventArgs)
        Me.DialogResult = False
        Me.Close()
    End Sub

    Private Sub btAceptar_Click(sender As Object, e As RoutedEventArgs)
        Try
            ' Fecha is assigned before the check, so it also changes when a required date is
            ' missing and the dialog stays open.
            Fecha = deFecha.EditValue
            If _Obligatoria AndAlso Not Fecha.HasValue Then
                DXMessageBox.Show("La fecha es obligatoria", "Atención")
                Exit Sub
            End If
            Me.DialogResult = True
            Me.Close()
        Catch ex As Exception
            ErrorNoControladoAp("dxwFecha", ex)
            DXMessageBox.Show(ex.Message(), "Error")
        End Try
    End Sub
End Class
