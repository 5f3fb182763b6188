' Stand-in for tsWPF (the maker's WPF framework): VentanaVisorExcel (a workbook in a window) and ucVisualizadorInformes
' (a report viewer), on the DevExpress spreadsheet and document-viewer stand-ins.
Imports System.Windows
Imports System.Windows.Controls

Namespace tsWPF
    ' Holds a workbook to look at and change; SpreadsheetControl.Document is the workbook.
    Public Class VentanaVisorExcel
        Inherits DevExpress.Xpf.Core.DXWindow
        Public Class HojaCalculo
            Public Property Document As DevExpress.Spreadsheet.IWorkbook
        End Class
        Public ReadOnly Property SpreadsheetControl As New HojaCalculo
        Public Sub New(Datos As IO.Stream, Formato As Object)
            Title = "Excel"
            Dim wb As New DevExpress.Spreadsheet.Workbook
            If Datos IsNot Nothing Then wb.LoadDocument(Datos, Formato)
            SpreadsheetControl.Document = wb
            Monta(Me, {New TextBlock With {.Text = "Libro cargado: " & String.Join(", ", wb.Worksheets.Select(Function(h) h.Name))}}, Nothing)
        End Sub
    End Class

    ' A report viewer to put in a document panel; Visualizador is the DevExpress document viewer, which shows the
    ' report's plain document (its name, parameters and rows) as text.
    Public Class ucVisualizadorInformes
        Inherits UserControl
        Public ReadOnly Property Visualizador As New DevExpress.Xpf.DocumentViewer.DocumentViewerControl
        Public Sub New()
            Content = Visualizador
        End Sub
    End Class

End Namespace
