' Stand-in for DevExpress WPF ribbon, accordion, office, rich edit, printing and document viewer (DevExpress.Xpf.Ribbon/Accordion/Office/RichEdit/Printing/DocumentViewer.v23.2),
' XtraReports (DevExpress.XtraReports.v23.2 + Extensions), DevExpress.RichEdit.v23.2.Core and DevExpress.Data (DXErrorProvider): only the members GestionSeltefen uses.
' Renderers are not rebuilt: report, print, PDF, mail-merge and designer calls throw NotSupportedException.
Imports System.Collections.ObjectModel
Imports System.IO
Imports System.Windows.Controls
Imports System.Windows.Markup
Imports DevExpress.Xpf.Bars

Namespace DevExpress.XtraEditors.DXErrorProvider
    Public Enum ErrorType
        None
        [Default]
        Information
        Warning
        Critical
        User1
        User2
        User3
        User4
        User5
        User6
        User7
        User8
        User9
    End Enum
End Namespace

Namespace DevExpress.Xpf.Ribbon
    <ContentProperty("Items")>
    Public Class RibbonControl
        Inherits Control
        Public ReadOnly Property Items As New ObservableCollection(Of Object)
    End Class
    <ContentProperty("Pages")>
    Public Class RibbonDefaultPageCategory
        Inherits FrameworkContentElement
        Public ReadOnly Property Pages As New ObservableCollection(Of RibbonPage)
    End Class
    <ContentProperty("Groups")>
    Public Class RibbonPage
        Inherits FrameworkContentElement
        Public Property Caption As Object
        Public ReadOnly Property Groups As New ObservableCollection(Of RibbonPageGroup)
    End Class
    <ContentProperty("ItemLinks")>
    Public Class RibbonPageGroup
        Inherits FrameworkContentElement
        Public Property Caption As String
        Public ReadOnly Property ItemLinks As New ObservableCollection(Of Object)
    End Class
    <ContentProperty("ItemLinks")>
    Public Class BarButtonGroup
        Inherits BarItem
        Public ReadOnly Property ItemLinks As New ObservableCollection(Of Object)
    End Class
    Public Class BarButtonGroupLink
        Inherits BarItemLink
    End Class
    Public Class RibbonGalleryBarItemLink
        Inherits BarItemLink
    End Class
End Namespace

Namespace DevExpress.Xpf.Office.UI
    Public Class BarButtonColorEditItem
        Inherits BarItem
    End Class
    Public Class BarSplitButtonColorEditItem
        Inherits BarItem
    End Class
End Namespace

Namespace DevExpress.Xpf.Accordion
    Public Class AccordionItem
        Inherits HeaderedItemsControl
        Public Property IsExpanded As Boolean
        Public Property Command As System.Windows.Input.ICommand
        Public Property CommandParameter As Object
    End Class
    Public Class AccordionCustomItemFilterEventArgs
        Inherits EventArgs
        Public Sub New(item As Object, searchText As String)
            Me.Item = item : Me.SearchText = searchText
        End Sub
        Public ReadOnly Property Item As Object
        Public ReadOnly Property SearchText As String
        Public Property Accepted As Boolean?
    End Class
    Public Delegate Sub AccordionCustomItemFilterEventHandler(sender As Object, e As AccordionCustomItemFilterEventArgs)
    Public Class AccordionControl
        Inherits ItemsControl
        Public Event CustomItemFilter As AccordionCustomItemFilterEventHandler
        Public Property ShowSearchControl As Boolean
    End Class
End Namespace

Namespace DevExpress.XtraRichEdit
    Public Enum DocumentFormat
        Undefined
        PlainText
        Rtf
        Html
        OpenXml
        Mht
        WordML
        OpenDocument
        ePub
        Doc
        FlatOpc
    End Enum
    Public Class MailMergeOptions
        Public Property DataSource As Object
    End Class
    Public Class RichEditMailMergeOptions
        Public Property DataSource As Object
    End Class
    Public Class RichEditControlOptions
        Public ReadOnly Property MailMerge As New RichEditMailMergeOptions
    End Class
End Namespace

Namespace DevExpress.Xpf.RichEdit
    ' Holds the document bytes it was given and saves them back unchanged; no rich-text engine.
    Public Class RichEditControl
        Inherits Control
        Private doc As Byte()
        Public ReadOnly Property Options As New XtraRichEdit.RichEditControlOptions
        Public Sub LoadDocument(stream As Stream, format As XtraRichEdit.DocumentFormat)
            Dim ms As New MemoryStream
            stream.CopyTo(ms)
            doc = ms.ToArray()
        End Sub
        Public Sub SaveDocument(stream As Stream, format As XtraRichEdit.DocumentFormat)
            If doc IsNot Nothing Then stream.Write(doc, 0, doc.Length)
        End Sub
        Public Function CreateMailMergeOptions() As XtraRichEdit.MailMergeOptions
            Return New XtraRichEdit.MailMergeOptions
        End Function
        Public Sub MailMerge(options As XtraRichEdit.MailMergeOptions, targetStream As Stream, format As XtraRichEdit.DocumentFormat)
            Throw New NotSupportedException("Rich-text mail merge renderer not available in this stand-in.")
        End Sub
    End Class
    Public Class RichEditUICommand
        Inherits DependencyObject
    End Class
    Public Class GalleryStyleItem
        Inherits BarItem
    End Class
    Public Class InsertMergeFieldsBarSubItem
        Inherits BarSubItem
    End Class
    Public Class PaperKindBarListItem
        Inherits BarListItem
    End Class
End Namespace

Namespace DevExpress.XtraReports.Parameters
    Public Class Parameter
        Public Property Name As String
        Public Property Value As Object
        Public Property Visible As Boolean = True
    End Class
    Public Class ParameterCollection
        Inherits Collection(Of Parameter)
    End Class
End Namespace

Namespace DevExpress.XtraReports.UI
    ' Keeps the report layout bytes (saved back unchanged); building pages, printing and exporting need the report renderer.
    Public Class XtraReport
        Private layout As Byte()
        Public ReadOnly Property Parameters As New Parameters.ParameterCollection
        Public Property DataSource As Object
        Public Property DisplayName As String
        Public Property Tag As Object
        Public Shared Function FromStream(stream As Stream, loadState As Boolean) As XtraReport
            Dim ms As New MemoryStream
            If stream.CanSeek Then stream.Position = 0
            stream.CopyTo(ms)
            Return New XtraReport With {.layout = ms.ToArray()}
        End Function
        Public Sub SaveLayout(stream As Stream)
            If layout IsNot Nothing Then stream.Write(layout, 0, layout.Length)
        End Sub
        Public Sub ApplyLocalization(cultureName As String)
        End Sub
        Public Sub CreateDocument(Optional buildPagesInBackground As Boolean = False)
        End Sub
        Public Sub ExportToPdf(stream As Stream)
            Throw New NotSupportedException("Report renderer not available in this stand-in: cannot export to PDF.")
        End Sub
    End Class
    Public Class ReportPrintTool
        Public Sub New(report As XtraReport, Optional createDocument As Boolean = True)
            Me.Report = report
        End Sub
        Public ReadOnly Property Report As XtraReport
        Public Sub Print()
            Throw New NotSupportedException("Report renderer not available in this stand-in: cannot print.")
        End Sub
        Public Function PrintDialog() As Boolean?
            Throw New NotSupportedException("Report renderer not available in this stand-in: cannot print.")
        End Function
    End Class
End Namespace

Namespace DevExpress.XtraReports.UserDesigner
    Public Enum ReportCommand
        None
        Preview
        SaveFile
        SaveFileAs
    End Enum
    Public Enum ReportState
        None
        Opening
        Opened
        Changed
        Saved
    End Enum
    Public Interface ICommandHandler
        Sub HandleCommand(command As ReportCommand, args As Object())
        Function CanHandleCommand(command As ReportCommand, ByRef useNextHandler As Boolean) As Boolean
    End Interface
    Public Class DesignerLoadedEventArgs
        Inherits EventArgs
    End Class
    Public Delegate Sub DesignerLoadedEventHandler(sender As Object, e As DesignerLoadedEventArgs)
    Public Class XRDesignPanel
        Public Property Report As UI.XtraReport
        Public Property ReportState As ReportState
    End Class
    Public Class XRDesignMdiController
        Private ReadOnly handlers As New List(Of ICommandHandler)
        Public Event DesignPanelLoaded As DesignerLoadedEventHandler
        Public Sub AddCommandHandler(handler As ICommandHandler)
            handlers.Add(handler)
        End Sub
        Public Sub OpenReport(report As UI.XtraReport)
            RaiseEvent DesignPanelLoaded(New XRDesignPanel With {.Report = report}, New DesignerLoadedEventArgs)
        End Sub
    End Class
    Public Class XRDesignForm
        Public ReadOnly Property DesignMdiController As New XRDesignMdiController
        Public Function ShowDialog() As Object
            Throw New NotSupportedException("Report designer not available in this stand-in.")
        End Function
    End Class
End Namespace

Namespace DevExpress.Xpf.Printing
    Public NotInheritable Class PrintHelper
        Public Shared Sub Print(source As Object)
            Throw New NotSupportedException("Print renderer not available in this stand-in.")
        End Sub
        Public Shared Sub PrintDirect(source As Object)
            Throw New NotSupportedException("Print renderer not available in this stand-in.")
        End Sub
    End Class
End Namespace

Namespace DevExpress.Xpf.DocumentViewer
    Public Class DocumentViewerControl
        Inherits Control
        Public Property DocumentSource As Object
    End Class
End Namespace
