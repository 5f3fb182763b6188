' Collects a date and an output file path for an XML transfer file. On DialogResult True the
' caller reads them from the public Fecha and NombreFichero fields. Loaded sets the date to today
' and the path to the caller's default, or to a dated name in the Documents folder. The browse
' button picks the path with a save dialog. Accept requires a path and asks before reusing an
' existing file, and only then copies both values into the fields.
Imports bdGestionSeltefen
Imports DevExpress.Spreadsheet
Imports DevExpress.Xpf.Core
Imports DevExpress.Xpf.Editors
Imports System.IO
Imports System.Windows
Imports DevExpress.XtraRichEdit.Commands
Imports DevExpress.Pdf.Native
Imports System.Math

Public Class dxwDatosTransferenciaSEPA
    Public NombreFichero As String
    Public Fecha As Date
    Private _NombreFicheroDefecto As String

#Region "Manejo de la ventana"
    Private Sub dxw_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        teFecha.EditValue = Today
        ' In VB an unset (Nothing) string equals "", so the parameterless constructor also gets
        ' the generated default, for example PagoLiqCias-yyyyMMdd.xml with today's date.
        If _NombreFicheroDefecto = "" Then
            beNombreFichero.EditValue = Environment.GetFolderPath(Environment.SpecialFolder.MyDocuments) + "\PagoLiqCias-" + Today.ToString("yyyyMMdd") + ".xml"
        Else
            beNombreFichero.EditValue = _NombreFicheroDefecto
        End If
        teFecha.Focus()
    End Sub

    Public Sub New(NombreFicheroDefecto As String)

        _NombreFicheroDefecto = NombreFicheroDefecto
        InitializeComponent()
    End Sub

    Public Sub New()

        InitializeComponent()
    End Sub
#End Region

#Region "Botones"
    Private Sub btCancelar_Click(sender As Object, e As RoutedEventArgs)
        DialogResult = False
        Close()
    End Sub

    Private Sub btAceptar_Click(sender As Object, e As RoutedEventArgs)
        Try
            If beNombreFichero.EditValue IsNot Nothing Then
                ' A new file is accepted at once; an existing one needs the user's confirmation to
                ' be replaced.
                If Not File.Exists(beNombreFichero.EditValue) Then
                    Fecha = teFecha.EditValue
                    NombreFichero = beNombreFichero.EditValue
                    DialogResult = True
                    Close()
                Else
                    ' Answering No leaves the dialog open and the public fields untouched.
                    If DXMessageBox.Show("El fichero " + beNombreFichero.EditText + " ya existe. ¿Desea reemplazarlo?", "Atención", MessageBoxButton.YesNo) = MessageBoxResult.Yes Then
                        Fecha = teFecha.EditValue
                        NombreFichero = beNombreFichero.EditValue
                        DialogResult = True
                        Close()
                    End If
                End If
            Else
                DXMessageBox.Show("El nombre del fichero es obligatorio", "Atención")
            End If
        Catch ex As Exception
            FuncionesDinamicas.ErrorNoControladoAp("dxwDatosTransferenciaSEPA", ex)
            DXMessageBox.Show(ex.Message, "Error")
        End Try
    End Sub
#End Region

    Private Sub beNombreFichero_DefaultButtonClick(sender As Object, e As RoutedEventArgs)
        Dim sfdRemesa As New Microsoft.Win32.SaveFileDialog
        ' The suggested name here differs from the default set in Loaded and uses the current date
        ' as yyyyMMdd.
        sfdRemesa.FileName = "SEPA34.14" + Now.ToString("yyyyMMdd") + ".xml"
        sfdRemesa.Filter = "Archivo xml|*.xml"
        sfdRemesa.DefaultExt = ".xml"
        sfdRemesa.Title = "Seleccione dónde guardar el archivo SEPA 34.14 de transferencias"
        ' Disabling CheckFileExists lets the user type a file name that does not exist yet.
        sfdRemesa.CheckFileExists = False
        ' ShowDialog returns a nullable Boolean, so the path changes only when the user confirms
        ' the dialog.
        If sfdRemesa.ShowDialog Then
            beNombreFichero.EditValue = sfdRemesa.FileName
        End If
    End Sub
End Class
