' Stand-in for DevExpress WPF ribbon, accordion, office, rich edit, printing and document viewer (DevExpress.Xpf.Ribbon/Accordion/Office/RichEdit/Printing/DocumentViewer.v23.2),
' XtraReports (DevExpress.XtraReports.v23.2 + Extensions), DevExpress.RichEdit.v23.2.Core and DevExpress.Data (DXErrorProvider): only the members GestionSeltefen uses.
' Renderers are not rebuilt: reports and mail merges go through one plain renderer (DocumentoPlano below): the document is
' its name, its parameters ("name: value") and one block per data row, each public property of a simple type as
' "name: value", a property holding a list of rows as "name:" and an indented block per element (two levels down). PDF is written with PDFsharp, a merged letter as docx (DocumentFormat.OpenXml) or plain text; the
' document viewer shows the same text. There is no printer: printing prints nothing and returns; the report designer
' opens nothing and leaves the report as it was.
'
' Plain layout (what the plantillas rows hold for reports and letters). XtraReport.FromStream and
' RichEditControl.LoadDocument accept any bytes, an empty stream included, and keep them unchanged (SaveLayout and
' SaveDocument write them back). Read as UTF-8 text, content that is plain text (no control characters but tab and line
' breaks, not starting with "<") gives the document's name in its first non-blank line (the report's DisplayName, the
' letter's heading), and each later line "Parametro: Nombre" declares a report parameter of that name (as "Parametro: Fecha",
' the parameter the program fills in); other lines are ignored. Any other content (a DevExpress .repx, a .docx, binary data)
' loads as a document with no name and no parameters. Example of a report template: "Facturas de agentes" + newline +
' "Parametro: Fecha".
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
    ' A header with its child items under it; a click on an item runs its Command with CommandParameter.
    Public Class AccordionItem
        Inherits HeaderedItemsControl
        Private Shared ReadOnly Plantilla As ControlTemplate = CType(XamlReader.Parse(
            "<ControlTemplate xmlns='http://schemas.microsoft.com/winfx/2006/xaml/presentation' TargetType='HeaderedItemsControl'>" &
            "<StackPanel Background='Transparent'><ContentPresenter ContentSource='Header' Margin='4,2'/><ItemsPresenter Margin='12,0,0,0'/></StackPanel></ControlTemplate>"), ControlTemplate)
        Public Sub New()
            Template = Plantilla
        End Sub
        Public Property IsExpanded As Boolean
        Public Property Command As System.Windows.Input.ICommand
        Public Property CommandParameter As Object
        Protected Overrides Sub OnMouseLeftButtonUp(e As System.Windows.Input.MouseButtonEventArgs)
            MyBase.OnMouseLeftButtonUp(e)
            If e.Handled OrElse Command Is Nothing Then Return
            e.Handled = True
            If Command.CanExecute(CommandParameter) Then Command.Execute(CommandParameter)
        End Sub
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
    ' The items under a search box (ShowSearchControl). When the search text changes, CustomItemFilter is raised for each
    ' item; an item the handler leaves undecided is accepted when its header holds the text. Items not accepted are
    ' hidden; an accepted group shows all its items, and a group with an accepted item shows.
    Public Class AccordionControl
        Inherits ItemsControl
        Private Shared ReadOnly Plantilla As ControlTemplate = CType(XamlReader.Parse(
            "<ControlTemplate xmlns='http://schemas.microsoft.com/winfx/2006/xaml/presentation' xmlns:x='http://schemas.microsoft.com/winfx/2006/xaml' TargetType='ItemsControl'>" &
            "<DockPanel><TextBox x:Name='PART_Buscar' DockPanel.Dock='Top' Margin='2'/>" &
            "<ScrollViewer VerticalScrollBarVisibility='Auto'><ItemsPresenter/></ScrollViewer></DockPanel></ControlTemplate>"), ControlTemplate)
        Public Shared ReadOnly SearchTextProperty As DependencyProperty = DependencyProperty.Register("SearchText", GetType(String), GetType(AccordionControl),
            New PropertyMetadata(Nothing, Sub(d, e) CType(d, AccordionControl).Filtra()))
        Public Event CustomItemFilter As AccordionCustomItemFilterEventHandler
        Public Property ShowSearchControl As Boolean
        Public Sub New()
            Template = Plantilla
        End Sub
        Public Property SearchText As String
            Get
                Return GetValue(SearchTextProperty)
            End Get
            Set(value As String)
                SetValue(SearchTextProperty, value)
            End Set
        End Property
        Public Overrides Sub OnApplyTemplate()
            MyBase.OnApplyTemplate()
            Dim caja = TryCast(GetTemplateChild("PART_Buscar"), TextBox)
            If caja Is Nothing Then Return
            caja.Visibility = If(ShowSearchControl, Visibility.Visible, Visibility.Collapsed)
            AddHandler caja.TextChanged, Sub() SearchText = caja.Text
        End Sub
        Private Sub Filtra()
            For Each o In Items
                Filtra(o, False)
            Next
        End Sub
        ' Whether the item shows; padreAceptado shows it whatever the filter says.
        Private Function Filtra(o As Object, padreAceptado As Boolean) As Boolean
            Dim texto = If(SearchText, "")
            Dim e As New AccordionCustomItemFilterEventArgs(o, texto)
            If texto <> "" Then RaiseEvent CustomItemFilter(Me, e)
            Dim cabecera = If(TryCast(o, HeaderedItemsControl)?.Header, o)
            Dim aceptado = texto = "" OrElse If(e.Accepted, Convert.ToString(cabecera).IndexOf(texto, StringComparison.CurrentCultureIgnoreCase) >= 0)
            Dim grupo = TryCast(o, ItemsControl)
            Dim alguno = False
            If grupo IsNot Nothing Then
                For Each h In grupo.Items
                    If Filtra(h, padreAceptado OrElse aceptado) Then alguno = True
                Next
            End If
            Dim visible = padreAceptado OrElse aceptado OrElse alguno
            Dim fe = TryCast(o, UIElement)
            If fe IsNot Nothing Then fe.Visibility = If(visible, Visibility.Visible, Visibility.Collapsed)
            Return visible
        End Function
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
    ' Holds the document bytes it was given and saves them back unchanged; no rich-text engine. MailMerge writes the
    ' plain document: the template's name (plain layout), then one block per DataSource row of its merge fields.
    Public Class RichEditControl
        Inherits Control
        Private doc As Byte()
        Public ReadOnly Property Options As New XtraRichEdit.RichEditControlOptions
        Public Sub LoadDocument(stream As Stream, format As XtraRichEdit.DocumentFormat)
            Dim ms As New MemoryStream
            stream.CopyTo(ms)
            doc = ms.ToArray()
        End Sub
        Public Function CreateNewDocument(Optional raiseDocumentClosing As Boolean = False) As Boolean
            doc = Nothing
            Return True
        End Function
        Public Sub SaveDocument(stream As Stream, format As XtraRichEdit.DocumentFormat)
            If doc IsNot Nothing Then stream.Write(doc, 0, doc.Length)
        End Sub
        Public Function CreateMailMergeOptions() As XtraRichEdit.MailMergeOptions
            Return New XtraRichEdit.MailMergeOptions
        End Function
        ' OpenXml gives a docx with one paragraph per line; any other format plain UTF-8 text.
        Public Sub MailMerge(options As XtraRichEdit.MailMergeOptions, targetStream As Stream, format As XtraRichEdit.DocumentFormat)
            Dim plano = XtraReports.UI.DocumentoPlano.Lee(doc)
            Dim lineas = XtraReports.UI.DocumentoPlano.Lineas(plano.Nombre, Nothing, If(options.DataSource, Me.Options.MailMerge.DataSource))
            If format = XtraRichEdit.DocumentFormat.OpenXml Then
                Using d = Global.DocumentFormat.OpenXml.Packaging.WordprocessingDocument.Create(targetStream, Global.DocumentFormat.OpenXml.WordprocessingDocumentType.Document)
                    d.AddMainDocumentPart().Document = New Global.DocumentFormat.OpenXml.Wordprocessing.Document(New Global.DocumentFormat.OpenXml.Wordprocessing.Body(
                        lineas.Select(Function(l) New Global.DocumentFormat.OpenXml.Wordprocessing.Paragraph(New Global.DocumentFormat.OpenXml.Wordprocessing.Run(
                            New Global.DocumentFormat.OpenXml.Wordprocessing.Text(l) With {.Space = Global.DocumentFormat.OpenXml.SpaceProcessingModeValues.Preserve})))))
                End Using
            Else
                Dim b = New System.Text.UTF8Encoding(False).GetBytes(String.Join(vbCrLf, lineas))
                targetStream.Write(b, 0, b.Length)
            End If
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
    ' The plain renderer shared by reports and mail merge (see the top of this file).
    Friend Module DocumentoPlano
        ' The name and the parameter names a stored template gives (plain layout); Nothing and none for other content.
        Friend Function Lee(contenido As Byte()) As (Nombre As String, Parametros As List(Of String))
            Dim r = (Nombre:=CStr(Nothing), Parametros:=New List(Of String))
            If contenido Is Nothing Then Return r
            Dim texto = New System.Text.UTF8Encoding(False).GetString(contenido).TrimStart(ChrW(&HFEFF))
            If texto.TrimStart().StartsWith("<") OrElse texto.Any(Function(c) c = ChrW(&HFFFD) OrElse (Char.IsControl(c) AndAlso c <> vbTab AndAlso c <> vbCr AndAlso c <> vbLf)) Then Return r
            For Each l In texto.Split({vbCrLf, vbLf}, StringSplitOptions.RemoveEmptyEntries).Select(Function(x) x.Trim()).Where(Function(x) x <> "")
                If r.Nombre Is Nothing Then
                    r.Nombre = l
                ElseIf l.StartsWith("Parametro:", StringComparison.OrdinalIgnoreCase) Then
                    r.Parametros.Add(l.Substring(10).Trim())
                End If
            Next
            Return r
        End Function

        ' The document's lines: its name, each parameter "name: value", then per row each public property of a simple type
        ' and each property holding a list of rows (Campos).
        Friend Function Lineas(nombre As String, parametros As IEnumerable(Of Parameters.Parameter), datos As Object) As List(Of String)
            Dim l As New List(Of String)
            If Not String.IsNullOrEmpty(nombre) Then l.Add(nombre)
            For Each p In If(parametros, New Parameters.Parameter() {})
                l.Add(p.Name & ": " & Valor(p.Value))
            Next
            If TypeOf datos Is ComponentModel.IListSource Then datos = CType(datos, ComponentModel.IListSource).GetList()
            Dim filas As IEnumerable(Of Object) = If(datos Is Nothing, New Object() {}, If(TypeOf datos Is IEnumerable AndAlso Not TypeOf datos Is String, CType(datos, IEnumerable).Cast(Of Object)(), New Object() {datos}))
            For Each fila In filas
                l.Add("")
                If fila Is Nothing OrElse EsSimple(fila.GetType()) Then l.Add(Valor(fila)) : Continue For
                Campos(fila, "", 0, l)
            Next
            Return l
        End Function

        ' A row's simple properties as "name: value"; then each property holding a list of rows as "name:" and, indented, a
        ' block per element in the same form. Lists are followed two levels down, no further (a navigation collection can
        ' lead back to its parent); a collection, or a listed row's field, its context can no longer load is left out.
        Private Sub Campos(fila As Object, sangria As String, nivel As Integer, l As List(Of String))
            For Each p In fila.GetType().GetProperties().Where(Function(x) x.CanRead AndAlso x.GetIndexParameters().Length = 0 AndAlso EsSimple(x.PropertyType))
                Dim v As Object
                Try
                    v = p.GetValue(fila)
                Catch ex As Exception When nivel > 0
                    Continue For
                End Try
                l.Add(sangria & p.Name & ": " & Valor(v))
            Next
            If nivel = 2 Then Return
            For Each p In fila.GetType().GetProperties(Reflection.BindingFlags.Public Or Reflection.BindingFlags.Instance).Where(Function(x) x.CanRead AndAlso x.GetIndexParameters().Length = 0 AndAlso EsLista(x.PropertyType))
                Dim elementos As List(Of Object)
                Try
                    elementos = If(CType(p.GetValue(fila), IEnumerable)?.Cast(Of Object)().ToList(), New List(Of Object))
                Catch ex As Exception
                    Continue For
                End Try
                l.Add(sangria & p.Name & ":")
                For Each e In elementos
                    l.Add("")
                    If e Is Nothing OrElse EsSimple(e.GetType()) Then l.Add(sangria & "  " & Valor(e)) Else Campos(e, sangria & "  ", nivel + 1, l)
                Next
            Next
        End Sub

        ' A list of rows: an IEnumerable(Of T) whose T is not a simple type.
        Private Function EsLista(t As Type) As Boolean
            Dim i = If(t.IsGenericType AndAlso t.GetGenericTypeDefinition() Is GetType(IEnumerable(Of )), t, t.GetInterfaces().FirstOrDefault(Function(x) x.IsGenericType AndAlso x.GetGenericTypeDefinition() Is GetType(IEnumerable(Of ))))
            Return i IsNot Nothing AndAlso Not EsSimple(i.GetGenericArguments()(0))
        End Function

        Private Function EsSimple(t As Type) As Boolean
            t = If(Nullable.GetUnderlyingType(t), t)
            Return t.IsPrimitive OrElse t.IsEnum OrElse t Is GetType(String) OrElse t Is GetType(Decimal) OrElse t Is GetType(Date) OrElse t Is GetType(DateTimeOffset) OrElse t Is GetType(TimeSpan) OrElse t Is GetType(Guid)
        End Function

        Private Function Valor(v As Object) As String
            If TypeOf v Is Date AndAlso CDate(v).TimeOfDay = TimeSpan.Zero Then Return CDate(v).ToShortDateString()
            Return Convert.ToString(v, Globalization.CultureInfo.CurrentCulture)
        End Function

        ' A4 pages of Helvetica text (a standard PDF font, so no font file is needed), 64 lines a page.
        Friend Sub EscribePdf(lineas As IList(Of String), destino As Stream)
            Const PorPagina = 64
            Dim ansi = System.Text.Encoding.GetEncoding(1252)
            Using doc As New PdfSharp.Pdf.PdfDocument()
                doc.Options.CompressContentStreams = False
                Dim fuente As New PdfSharp.Pdf.PdfDictionary(doc)
                fuente.Elements.SetName("/Type", "/Font") : fuente.Elements.SetName("/Subtype", "/Type1")
                fuente.Elements.SetName("/BaseFont", "/Helvetica") : fuente.Elements.SetName("/Encoding", "/WinAnsiEncoding")
                doc.Internals.AddObject(fuente)
                Dim i = 0
                Do
                    Dim pagina = doc.AddPage()
                    pagina.Size = PdfSharp.PageSize.A4
                    Dim sb As New System.Text.StringBuilder("BT /F1 10 Tf 12 TL 50 800 Td" & vbLf)
                    For Each t In lineas.Skip(i).Take(PorPagina)
                        sb.Append("(").Append(t.Replace("\", "\\").Replace("(", "\(").Replace(")", "\)")).Append(") Tj T*").Append(vbLf)
                    Next
                    sb.Append("ET")
                    Dim contenido As New PdfSharp.Pdf.PdfDictionary(doc)
                    contenido.CreateStream(ansi.GetBytes(sb.ToString()))
                    doc.Internals.AddObject(contenido)
                    pagina.Elements("/Contents") = contenido.Reference
                    Dim fuentes As New PdfSharp.Pdf.PdfDictionary(doc)
                    fuentes.Elements("/F1") = fuente.Reference
                    Dim recursos As New PdfSharp.Pdf.PdfDictionary(doc)
                    recursos.Elements("/Font") = fuentes
                    pagina.Elements("/Resources") = recursos
                    i += PorPagina
                Loop While i < lineas.Count
                doc.Save(destino, False)
            End Using
        End Sub
    End Module

    ' Keeps the report layout bytes (saved back unchanged); its name and parameters come from a plain layout.
    Public Class XtraReport
        Private layout As Byte()
        Friend Event DocumentoCreado As EventHandler
        Public ReadOnly Property Parameters As New Parameters.ParameterCollection
        Public Property DataSource As Object
        Public Property DisplayName As String
        Public Property Tag As Object
        Public Shared Function FromStream(stream As Stream, loadState As Boolean) As XtraReport
            Dim ms As New MemoryStream
            If stream.CanSeek Then stream.Position = 0
            stream.CopyTo(ms)
            Dim xr As New XtraReport With {.layout = ms.ToArray()}
            Dim plano = DocumentoPlano.Lee(xr.layout)
            xr.DisplayName = plano.Nombre
            For Each p In plano.Parametros
                xr.Parameters.Add(New Parameters.Parameter With {.Name = p})
            Next
            Return xr
        End Function
        Public Sub SaveLayout(stream As Stream)
            If layout IsNot Nothing Then stream.Write(layout, 0, layout.Length)
        End Sub
        Public Sub ApplyLocalization(cultureName As String)
        End Sub
        Public Sub CreateDocument(Optional buildPagesInBackground As Boolean = False)
            RaiseEvent DocumentoCreado(Me, EventArgs.Empty)
        End Sub
        ' The plain document of the report as it stands.
        Friend Function Texto() As List(Of String)
            Return DocumentoPlano.Lineas(DisplayName, Parameters, DataSource)
        End Function
        Public Sub ExportToPdf(stream As Stream)
            DocumentoPlano.EscribePdf(Texto(), stream)
        End Sub
    End Class
    ' No printer: printing prints nothing.
    Public Class ReportPrintTool
        Implements IDisposable
        Public Sub New(report As XtraReport, Optional createDocument As Boolean = True)
            Me.Report = report
        End Sub
        Public ReadOnly Property Report As XtraReport
        Public Sub Print()
        End Sub
        Public Function PrintDialog() As Boolean?
            Return True
        End Function
        Public Sub Dispose() Implements IDisposable.Dispose
        End Sub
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
        ' No designer: opens nothing, so the report and its stored template stay as they were.
        Public Function ShowDialog() As Object
            Return Nothing
        End Function
        Public Sub Dispose()
        End Sub
    End Class
End Namespace

Namespace DevExpress.Xpf.Printing
    ' No printer: printing prints nothing and returns.
    Public NotInheritable Class PrintHelper
        Public Shared Sub Print(source As Object)
        End Sub
        Public Shared Sub PrintDirect(source As Object)
        End Sub
    End Class
End Namespace

Namespace DevExpress.Xpf.DocumentViewer
    ' Shows a report's plain document as text, again each time the report's document is created.
    Public Class DocumentViewerControl
        Inherits ContentControl
        Private origen As Object
        Public Property DocumentSource As Object
            Get
                Return origen
            End Get
            Set(value As Object)
                Dim xr = TryCast(origen, XtraReports.UI.XtraReport)
                If xr IsNot Nothing Then RemoveHandler xr.DocumentoCreado, AddressOf Muestra
                origen = value
                xr = TryCast(value, XtraReports.UI.XtraReport)
                If xr IsNot Nothing Then AddHandler xr.DocumentoCreado, AddressOf Muestra
                Muestra(Nothing, Nothing)
            End Set
        End Property
        Private Sub Muestra(sender As Object, e As EventArgs)
            Dim xr = TryCast(origen, XtraReports.UI.XtraReport)
            Content = New TextBox With {.IsReadOnly = True, .FontFamily = New System.Windows.Media.FontFamily("Consolas"),
                .VerticalScrollBarVisibility = ScrollBarVisibility.Auto, .HorizontalScrollBarVisibility = ScrollBarVisibility.Auto,
                .Text = If(xr Is Nothing, Convert.ToString(origen), String.Join(vbCrLf, xr.Texto()))}
        End Sub
    End Class
End Namespace
