' Collects a date range, an optional or required company and a set of ramos, then exposes them
' through public fields when accepted. The constructor fills the combo and the grid, preselects
' every ramo, and stores whether a company is mandatory. The accept handler validates before
' copying anything, so the fields change only when the dialog closes with True.
Imports DevExpress.Xpf.Core
Imports System.Windows

Public Class dxwIntervaloFechasCiaRamos
    Public NombreFichero As String
    Public FechaInicial As Nullable(Of Date)
    Public FechaFinal As Nullable(Of Date)
    ''' <summary>
    ''' Stays Nothing when no company is chosen, which is only possible when CiaObligatoria is
    ''' False.
    ''' </summary>
    Public idCia As Nullable(Of Integer)
    Public RamosSeleccionados As List(Of bdGestionSeltefen.ramos)
    Private _CiaObligatoria As Boolean

    Public Sub New(Cias As List(Of bdGestionSeltefen.companias), Ramos As List(Of bdGestionSeltefen.ramos), Optional FechaInicio As Nullable(Of Date) = Nothing, Optional FechaFin As Nullable(Of Date) = Nothing, Optional Titulo As String = "Introduzca Datos", Optional CiaObligatoria As Boolean = True)

        ' Llamada necesaria para diseñador.
        InitializeComponent()

        ' Agregue cualquier inicialización después de la llamada a InitializeComponent().
        Me.Title = Titulo
        deFechaInicial.EditValue = FechaInicio
        deFechaFinal.EditValue = FechaFin
        cbcompania.ItemsSource = Cias
        gcRamos.ItemsSource = Ramos
        ' Every ramo starts selected, so accepting without touching the grid returns all of them.
        gcRamos.SelectAll()
        _CiaObligatoria = CiaObligatoria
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
            ' Both dates are always required, but the company only when _CiaObligatoria is set.
            ' For example, with CiaObligatoria False, both dates filled and no company, the check
            ' passes and idCia remains Nothing.
            If deFechaFinal.EditValue Is Nothing Or deFechaInicial.EditValue Is Nothing OrElse (cbcompania.EditValue Is Nothing And _CiaObligatoria) Then
                DXMessageBox.Show("Los campos de fechas y compañía son obligatorios")
            Else
                FechaInicial = deFechaInicial.EditValue
                FechaFinal = deFechaFinal.EditValue
                If cbcompania.EditValue IsNot Nothing Then idCia = CInt(cbcompania.EditValue)
                ' Deselecting every row yields an empty list rather than Nothing.
                RamosSeleccionados = gcRamos.ElementosSeleccionados.Cast(Of bdGestionSeltefen.ramos).ToList
                Me.DialogResult = True
                Me.Close()
            End If

        Catch ex As Exception
            ErrorNoControladoAp("dxwIntervaloFechasCia", ex)
            DXMessageBox.Show(ex.Message(), "Error")
        End Try
    End Sub
End Class
