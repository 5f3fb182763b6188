' A dialog that asks for an optional date range and a company, where the constructor decides which
' of the three fields are required. The constructor preloads both date editors, fills the company
' combo and may preselect a company. Accept checks the required fields, copies the values into the
' public fields and closes with DialogResult True. The parameterless constructor leaves every flag
' False, so nothing is required and the combo has no items.
Imports DevExpress.Xpf.Core
Imports DevExpress.Xpf.Editors
Imports bdGestionSeltefen

Public Class dxwIntervaloFechasCia
    Public NombreFichero As String
    Public FechaInicial As Date?
    Public FechaFinal As Date?
    Public idCia As Integer?
    Private _CiaObligatoria As Boolean
    Private _FechaInicialObligatoria As Boolean
    Private _FechaFinalObligatoria As Boolean

    Private _idCiaDefecto As Integer?

    Public Sub New(Cias As List(Of companias), Optional FechaInicio As Date? = Nothing, Optional FechaFin As Date? = Nothing, Optional Titulo As String = "Introduzca Datos", Optional CiaObligatoria As Boolean = True, Optional FechaInicialObligatoria As Boolean = False, Optional FechaFinalObligatoria As Boolean = False, Optional idCiaDefecto As Integer? = Nothing)
        InitializeComponent()
        Me.Title = Titulo
        deFechaInicial.EditValue = FechaInicio
        deFechaFinal.EditValue = FechaFin
        cbcompania.ItemsSource = Cias
        _CiaObligatoria = CiaObligatoria
        _FechaInicialObligatoria = FechaInicialObligatoria
        _FechaFinalObligatoria = FechaFinalObligatoria
        ' This preselects by value, and accept reads the same value back through CInt, so the
        ' combo's value is handled as a company id.
        If idCiaDefecto.HasValue Then cbcompania.EditValue = idCiaDefecto
    End Sub
    Public Sub New()
        InitializeComponent()
    End Sub

    Private Sub btCancelar_Click(sender As Object, e As Windows.RoutedEventArgs)
        Me.DialogResult = False
        Me.Close()
    End Sub

    Private Sub btAceptar_Click(sender As Object, e As Windows.RoutedEventArgs)
        Try

            ' Each missing required field adds ", name". Substring(2) then drops the leading
            ' separator, so a missing initial date and company give "Fecha Inicial, Compañía".
            Dim Faltan As String = ""
            If deFechaInicial.EditValue Is Nothing AndAlso _FechaInicialObligatoria Then Faltan &= ", Fecha Inicial"
            If deFechaFinal.EditValue Is Nothing AndAlso _FechaFinalObligatoria Then Faltan &= ", Fecha Final"
            If cbcompania.EditValue Is Nothing AndAlso _CiaObligatoria Then Faltan &= ", Compañía"
            If Faltan <> "" Then
                DXMessageBox.Show("Los campos " & Faltan.Substring(2) & " son obligatorios.", "Atención")
                Exit Sub
            End If

            ' A date that is not required and is left empty is stored as Nothing.
            FechaInicial = deFechaInicial.EditValue
            FechaFinal = deFechaFinal.EditValue
            ' With an empty combo, idCia keeps whatever value it already had, which is Nothing on
            ' a fresh dialog.
            If cbcompania.EditValue IsNot Nothing Then
                idCia = CInt(cbcompania.EditValue)
            End If
            Me.DialogResult = True
            Me.Close()
        Catch ex As Exception
            ErrorNoControladoAp("dxwIntervaloFechasCia", ex)
            DXMessageBox.Show(ex.Message, "Error")
        End Try
    End Sub

End Class
