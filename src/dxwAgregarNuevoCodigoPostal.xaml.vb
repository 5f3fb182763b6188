' Registers a new postal code by linking it to a municipality the user picks, inside a dialog. The
' constructor keeps the code and opens a data context before the UI is built. The Loaded handler
' then shows the code, finds the province from its first two digits and fills the municipality
' list with that province's municipalities. Accept inserts a codigospostales row and saves. The
' context stays open for the dialog's whole life and is disposed on Closed.
Imports bdGestionSeltefen
Imports System.Windows
Imports DevExpress.Printing.Native
Imports DevExpress.Xpf.Core
Imports System.Math
Imports DevExpress.XtraRichEdit
Imports tsl5.Extensiones
Imports System.Data.Entity

Public Class dxwAgregarNuevoCodigoPostal
    Friend _CodigoPostal As String
    Private bd As gestionseltefenEntities

    Private Sub dxwAgregarNuevoCodigoPostal_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        teCodigoPostal.EditValue = _CodigoPostal
        ' Only a non-empty code of exactly five characters is looked up; any other code leaves the
        ' province blank and the municipality list empty.
        If _CodigoPostal.NothingAVacio <> "" Then
            If _CodigoPostal.Length = 5 Then
                ' For "28001" the province code is "28".
                Dim codigoProvincia = _CodigoPostal.Substring(0, 2)
                ' An unknown province prefix rejects the code outright, closing the dialog with
                ' DialogResult False before the user can act.
                If bd.provincias.FirstOrDefault(Function(x) x.CodigoProvincia = codigoProvincia) IsNot Nothing Then
                    teProvincia.EditValue = bd.provincias.First(Function(x) x.CodigoProvincia = codigoProvincia).Nombre
                    cbMunicipio.ItemsSource = bd.municipios.Where(Function(x) x.CodigoProvincia = codigoProvincia).OrderBy(Function(x) x.Nombre).ToList
                    cbMunicipio.Focus()
                Else
                    DXMessageBox.Show("El código postal es erróneo", "Atención")
                    DialogResult = False
                    Close()
                End If
            End If
        End If
    End Sub

    Public Sub New(ByVal CodigoPostal As String)

        _CodigoPostal = CodigoPostal

        ' The context must exist before InitializeComponent because Loaded queries it.
        bd = gestionseltefenEntities.NuevoContexto(False, False, True, Nothing, True, Nothing)

        InitializeComponent()
    End Sub

    Private Sub dxwAgregarNuevoCodigoPostal_Closed(sender As Object, e As EventArgs) Handles Me.Closed
        bd.Dispose()
    End Sub

    Private Sub btCancelar_Click(sender As Object, e As RoutedEventArgs)
        DialogResult = False
        Close()
    End Sub

    Private Sub btAceptar_Click(sender As Object, e As RoutedEventArgs)
        Try
            If cbMunicipio.EditValue IsNot Nothing Then
                ' The combo's selected value is stored as the municipality code of the new row.
                Dim CodigoMunicipio As String = cbMunicipio.EditValue
                Dim descripcionAdicional = ""
                If teDescripcionAdicional.EditValue IsNot Nothing Then
                    descripcionAdicional = teDescripcionAdicional.EditValue
                End If
                ' A blank additional description is saved as an empty string, never Nothing.
                Dim cp As New codigospostales With {.CodigoMunicipio = CodigoMunicipio, .CodigoPostal = _CodigoPostal, .DescripcionAdicional = descripcionAdicional}
                bd.AddTocodigospostales(cp)
                bd.GuardarCambios()
                DialogResult = True
                Close()
            Else
                DXMessageBox.Show("El municipio es obligatorio", "Atención")
            End If
        Catch ex As Exception
            ' On failure the error is logged and shown, and the dialog stays open so the user can
            ' retry or cancel.
            Utilidades.GeneraRegistroCorreoExcepcion(ex, NameOf(dxwAgregarNuevoCodigoPostal) + "." + NameOf(btAceptar_Click), False, Nothing)
            DXMessageBox.Show(ex.Message, "Error")
        End Try
    End Sub

End Class
