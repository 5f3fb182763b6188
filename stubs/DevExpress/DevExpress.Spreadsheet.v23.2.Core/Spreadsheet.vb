' Stand-in for the DevExpress spreadsheet document API (DevExpress.Spreadsheet.v23.2.Core + DevExpress.Docs.v23.2): only the members GestionSeltefen uses.
' Work is handed on to ClosedXML: saved files are real xlsx workbooks (Xls too: there is no legacy xls writer), loaded xlsx
' workbooks give back their cells. Formulas are read with the Spanish function names the program writes (=SUMA). No WPF types.
' Indices taken as numbers are zero-based, as in DevExpress; A1 references and row/column headings are as in Excel.
Imports System.Drawing
Imports System.IO
Imports System.Text
Imports ClosedXML.Excel

Namespace DevExpress.Spreadsheet

    Public Enum DocumentFormat
        Undefined
        Xlsx
        Xlsm
        Xls
        Csv
        Text
    End Enum

    Public Enum SpreadsheetHorizontalAlignment
        General
        Left
        Center
        Right
        Fill
        Justify
        CenterContinuous
        Distributed
    End Enum

    Public Enum BorderLineStyle
        None
        Thin
        Medium
        Dashed
        Dotted
        Thick
        [Double]
        Hair
        MediumDashed
        DashDot
        MediumDashDot
        DashDotDot
        MediumDashDotDot
        SlantDashDot
    End Enum

    Public Interface IWorkbook
        Inherits IDisposable
        ReadOnly Property Worksheets As WorksheetCollection
        Sub SaveDocument(stream As Stream, format As DocumentFormat)
        Function LoadDocument(stream As Stream, format As DocumentFormat) As Boolean
    End Interface

    Public Class Workbook
        Implements IWorkbook
        Private wb As XLWorkbook
        Private sheets As WorksheetCollection

        Public Sub New()
            Reset(New XLWorkbook())
            wb.AddWorksheet("Sheet1")
        End Sub

        Private Sub Reset(w As XLWorkbook)
            wb = w
            sheets = New WorksheetCollection(w)
        End Sub

        Public ReadOnly Property Worksheets As WorksheetCollection Implements IWorkbook.Worksheets
            Get
                Return sheets
            End Get
        End Property

        Public Function LoadDocument(fileName As String, Optional format As DocumentFormat = DocumentFormat.Undefined) As Boolean
            If format = DocumentFormat.Undefined Then format = FormatOf(fileName)
            Using fs = File.OpenRead(fileName)
                Return LoadDocument(fs, format)
            End Using
        End Function

        Public Function LoadDocument(bytes As Byte(), Optional format As DocumentFormat = DocumentFormat.Undefined) As Boolean
            Return LoadDocument(New MemoryStream(bytes), format)
        End Function

        Public Function LoadDocument(stream As Stream, format As DocumentFormat) As Boolean Implements IWorkbook.LoadDocument
            Dim ms As New MemoryStream
            stream.CopyTo(ms)
            ms.Position = 0
            Dim isZip = ms.Length > 1 AndAlso ms.GetBuffer()(0) = &H50 AndAlso ms.GetBuffer()(1) = &H4B
            If isZip Then
                Reset(New XLWorkbook(ms))
            ElseIf format = DocumentFormat.Csv OrElse format = DocumentFormat.Text Then
                Dim w As New XLWorkbook(), ws = w.AddWorksheet("Sheet1"), r = 1
                For Each line In New StreamReader(ms, Encoding.UTF8, True).ReadToEnd().Split({vbCrLf, vbLf}, StringSplitOptions.None)
                    If line = "" Then r += 1 : Continue For
                    Dim c = 1
                    For Each f In SplitCsv(line, If(format = DocumentFormat.Text, vbTab, ","))
                        ws.Cell(r, c).SetValue(f)
                        c += 1
                    Next
                    r += 1
                Next
                Reset(w)
            Else
                Throw New NotSupportedException("Only xlsx/xlsm and csv content can be read by this stand-in (legacy binary xls is not supported).")
            End If
            Return True
        End Function

        Public Sub SaveDocument(fileName As String, Optional format As DocumentFormat = DocumentFormat.Undefined)
            If format = DocumentFormat.Undefined Then format = FormatOf(fileName)
            Using fs = File.Create(fileName)
                SaveDocument(fs, format)
            End Using
        End Sub

        Public Function SaveDocument(format As DocumentFormat) As Byte()
            Dim ms As New MemoryStream
            SaveDocument(ms, format)
            Return ms.ToArray()
        End Function

        Public Sub SaveDocument(stream As Stream, format As DocumentFormat) Implements IWorkbook.SaveDocument
            Select Case format
                Case DocumentFormat.Xlsx, DocumentFormat.Xlsm, DocumentFormat.Xls, DocumentFormat.Undefined
                    ' There is no legacy xls writer: Xls is written as xlsx content.
                    ' ClosedXML keeps the stream it last saved to and reads it on the next save, so it gets a private one.
                    Dim ms As New MemoryStream
                    wb.SaveAs(ms)
                    ms.WriteTo(stream)
                Case DocumentFormat.Csv, DocumentFormat.Text
                    Dim sep = If(format = DocumentFormat.Csv, ",", vbTab)
                    Dim sb As New StringBuilder
                    Dim used = wb.Worksheet(1).RangeUsed()
                    If used IsNot Nothing Then
                        For Each row In used.Rows()
                            sb.AppendLine(String.Join(sep, row.Cells().Select(Function(c) Quote(If(c.DataType = XLDataType.DateTime, CDate(c.Value).ToShortDateString(), c.GetFormattedString()), sep))))
                        Next
                    End If
                    Dim b = New UTF8Encoding(False).GetBytes(sb.ToString())
                    stream.Write(b, 0, b.Length)
                Case Else
                    Throw New NotSupportedException("Saving as " & format.ToString() & " is not supported by this stand-in; use Xlsx or Csv.")
            End Select
        End Sub

        Public Sub CalculateFull()
            Try
                wb.RecalculateAllFormulas()
            Catch
                ' Formulas ClosedXML cannot evaluate are left for Excel to compute on open.
            End Try
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            wb.Dispose()
        End Sub

        Private Shared Function FormatOf(fileName As String) As DocumentFormat
            Select Case Path.GetExtension(fileName).ToLowerInvariant()
                Case ".csv" : Return DocumentFormat.Csv
                Case ".txt" : Return DocumentFormat.Text
                Case ".xls" : Return DocumentFormat.Xls
                Case ".xlsm" : Return DocumentFormat.Xlsm
                Case Else : Return DocumentFormat.Xlsx
            End Select
        End Function

        Private Shared Function Quote(s As String, sep As String) As String
            If s.Contains(sep) OrElse s.Contains("""") OrElse s.Contains(vbLf) Then Return """" & s.Replace("""", """""") & """"
            Return s
        End Function

        Private Shared Iterator Function SplitCsv(line As String, sep As String) As IEnumerable(Of String)
            Dim sb As New StringBuilder, q = False, i = 0
            While i < line.Length
                Dim ch = line(i)
                If q Then
                    If ch = """"c Then
                        If i + 1 < line.Length AndAlso line(i + 1) = """"c Then sb.Append(""""c) : i += 1 Else q = False
                    Else
                        sb.Append(ch)
                    End If
                ElseIf ch = """"c Then
                    q = True
                ElseIf ch = sep(0) Then
                    Yield sb.ToString() : sb.Clear()
                Else
                    sb.Append(ch)
                End If
                i += 1
            End While
            Yield sb.ToString()
        End Function
    End Class

    Public Class WorksheetCollection
        Implements IEnumerable(Of Worksheet)
        Private ReadOnly wb As XLWorkbook
        Friend Sub New(wb As XLWorkbook)
            Me.wb = wb
        End Sub
        Default Public ReadOnly Property Item(index As Integer) As Worksheet
            Get
                Return New Worksheet(wb.Worksheet(index + 1))
            End Get
        End Property
        Default Public ReadOnly Property Item(name As String) As Worksheet
            Get
                Return New Worksheet(wb.Worksheet(name))
            End Get
        End Property
        Public ReadOnly Property Count As Integer
            Get
                Return wb.Worksheets.Count
            End Get
        End Property
        Public Function Add(Optional name As String = Nothing) As Worksheet
            Return New Worksheet(If(name Is Nothing, wb.AddWorksheet(), wb.AddWorksheet(name)))
        End Function
        Public Function GetEnumerator() As IEnumerator(Of Worksheet) Implements IEnumerable(Of Worksheet).GetEnumerator
            Return wb.Worksheets.Select(Function(w) New Worksheet(w)).GetEnumerator()
        End Function
        Private Function GetEnumerator1() As IEnumerator Implements IEnumerable.GetEnumerator
            Return GetEnumerator()
        End Function
    End Class

    Public Class Worksheet
        Friend ReadOnly ws As IXLWorksheet
        Friend Sub New(ws As IXLWorksheet)
            Me.ws = ws
        End Sub
        Public Property Name As String
            Get
                Return ws.Name
            End Get
            Set(value As String)
                ws.Name = value
            End Set
        End Property
        Public ReadOnly Property Cells As New CellCollection(Me)
        Public ReadOnly Property Rows As New RowCollection(Me)
        Public ReadOnly Property Columns As New ColumnCollection(Me)
        Public Function Range(reference As String) As CellRange
            Return New CellRange(ws.Range(reference))
        End Function
        Public Sub MergeCells(range As CellRange)
            range.Merge()
        End Sub
    End Class

    Public Class CellCollection
        Private ReadOnly sh As Worksheet
        Friend Sub New(sh As Worksheet)
            Me.sh = sh
        End Sub
        Default Public ReadOnly Property Item(reference As String) As CellRange
            Get
                Return New CellRange(sh.ws.Range(reference))
            End Get
        End Property
        Default Public ReadOnly Property Item(rowIndex As Integer, columnIndex As Integer) As CellRange
            Get
                Return New CellRange(sh.ws.Cell(rowIndex + 1, columnIndex + 1).AsRange())
            End Get
        End Property
    End Class

    Public Class RowCollection
        Private ReadOnly sh As Worksheet
        Friend Sub New(sh As Worksheet)
            Me.sh = sh
        End Sub
        Default Public ReadOnly Property Item(index As Integer) As CellRange
            Get
                Dim r = sh.ws.Row(index + 1)
                Return New CellRange(r.AsRange(), r)
            End Get
        End Property
        Default Public ReadOnly Property Item(heading As String) As CellRange
            Get
                Dim r = sh.ws.Row(Integer.Parse(heading))
                Return New CellRange(r.AsRange(), r)
            End Get
        End Property
        ' Shifts the used cells from the row down by one (ClosedXML is slow on whole-row inserts).
        Public Sub Insert(index As Integer)
            Dim used = sh.ws.RangeUsed()
            If used Is Nothing OrElse used.LastRow().RowNumber() < index + 1 Then Return
            sh.ws.Range(index + 1, 1, used.LastRow().RowNumber(), used.LastColumn().ColumnNumber()).InsertRowsAbove(1)
        End Sub
    End Class

    Public Class ColumnCollection
        Private ReadOnly sh As Worksheet
        Friend Sub New(sh As Worksheet)
            Me.sh = sh
        End Sub
        Default Public ReadOnly Property Item(index As Integer) As CellRange
            Get
                Dim c = sh.ws.Column(index + 1)
                Return New CellRange(c.AsRange(), Nothing, c)
            End Get
        End Property
        Default Public ReadOnly Property Item(heading As String) As CellRange
            Get
                Dim c = sh.ws.Column(heading)
                Return New CellRange(c.AsRange(), Nothing, c)
            End Get
        End Property
    End Class

    ' A range of cells (a cell, row or column in DevExpress terms). Value reads the first cell: a String, Double, Boolean or DateTime, "" when empty.
    Public Class CellRange
        Friend ReadOnly R As IXLRange, Row As IXLRow, Col As IXLColumn
        Friend Sub New(r As IXLRange, Optional row As IXLRow = Nothing, Optional col As IXLColumn = Nothing)
            Me.R = r : Me.Row = row : Me.Col = col
        End Sub
        ' Whole rows and columns are styled as such, not cell by cell.
        Friend ReadOnly Property S As IXLStyle
            Get
                Return If(Row IsNot Nothing, Row.Style, If(Col IsNot Nothing, Col.Style, R.Style))
            End Get
        End Property
        Public Property Value As Object
            Get
                Dim c = R.FirstCell()
                If c.IsEmpty() Then Return ""
                Try
                    Return c.Value
                Catch
                    Return c.CachedValue
                End Try
            End Get
            Set(v As Object)
                SetValue(v)
            End Set
        End Property
        Public Sub SetValue(v As Object)
            For Each c In R.Cells()
                If v Is Nothing OrElse TypeOf v Is DBNull Then
                    c.Clear(XLClearOptions.Contents)
                ElseIf TypeOf v Is String OrElse TypeOf v Is Char OrElse TypeOf v Is [Enum] OrElse TypeOf v Is Guid Then
                    c.SetValue(v.ToString())
                ElseIf TypeOf v Is Boolean Then
                    c.SetValue(CBool(v))
                ElseIf TypeOf v Is DateTime Then
                    c.SetValue(CDate(v))
                ElseIf TypeOf v Is TimeSpan Then
                    c.SetValue(CType(v, TimeSpan))
                ElseIf TypeOf v Is IConvertible Then
                    c.SetValue(Convert.ToDouble(v))
                Else
                    c.SetValue(v.ToString())
                End If
            Next
        End Sub
        Public Property Formula As String
            Get
                Return "=" & R.FirstCell().FormulaA1
            End Get
            Set(value As String)
                R.FormulaA1 = EnIngles(If(value IsNot Nothing AndAlso value.StartsWith("="), value.Substring(1), value))
            End Set
        End Property
        ' The program writes formulas in its culture (es-ES): the Spanish names of the functions it writes become the
        ' English ones ClosedXML reads.
        Private Shared ReadOnly Funciones As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase) From {{"SUMA", "SUM"}}
        Private Shared Function EnIngles(formula As String) As String
            If formula Is Nothing Then Return Nothing
            Return System.Text.RegularExpressions.Regex.Replace(formula, "\b([A-Za-zÀ-ÿ.]+)\s*\(",
                Function(m) If(Funciones.ContainsKey(m.Groups(1).Value), Funciones(m.Groups(1).Value) & "(", m.Value))
        End Function
        Public Property NumberFormat As String
            Get
                Return R.FirstCell().Style.NumberFormat.Format
            End Get
            Set(value As String)
                S.NumberFormat.Format = value
            End Set
        End Property
        Public Property FillColor As Color
            Get
                ' The getter always gives Color.Empty in this stub, whatever fill was set, unlike
                ' DevExpress, which returns the range's fill color.
                Return Color.Empty
            End Get
            Set(value As Color)
                S.Fill.BackgroundColor = XLColor.FromColor(value)
            End Set
        End Property
        Public Property Height As Double
            Get
                Return If(Row, R.FirstRow().WorksheetRow()).Height
            End Get
            Set(value As Double)
                If Row IsNot Nothing Then Row.Height = value : Return
                For Each rr In R.Rows()
                    rr.WorksheetRow().Height = value
                Next
            End Set
        End Property
        Public ReadOnly Property Alignment As New Alignment(Me)
        Public ReadOnly Property Font As New SpreadsheetFont(Me)
        Public ReadOnly Property Borders As New Borders(Me)
        Public ReadOnly Property Fill As New Fill(Me)
        Public Sub Merge()
            R.Merge()
        End Sub
        Public Sub AutoFitColumns()
            Try
                If Col IsNot Nothing Then
                    Col.AdjustToContents()
                Else
                    For Each c In R.Columns()
                        c.WorksheetColumn().AdjustToContents()
                    Next
                End If
            Catch
                ' Measuring text needs a font rasteriser; without one widths stay as they are.
            End Try
        End Sub
        Public Function BeginUpdateFormatting() As Formatting
            Return New Formatting(Me)
        End Function
        ''' <summary>
        ''' Does nothing in this stub, because changes made through the Formatting object go
        ''' straight to the range's style. In DevExpress, changes made after BeginUpdateFormatting
        ''' are applied together when this call is made.
        ''' </summary>
        Public Sub EndUpdateFormatting(formatting As Formatting)
        End Sub
    End Class

    Public Class Formatting
        Friend Sub New(range As CellRange)
            Font = range.Font : Fill = range.Fill : Borders = range.Borders : Alignment = range.Alignment
        End Sub
        Public ReadOnly Property Font As SpreadsheetFont
        Public ReadOnly Property Fill As Fill
        Public ReadOnly Property Borders As Borders
        Public ReadOnly Property Alignment As Alignment
    End Class

    Public Class Alignment
        Private ReadOnly o As CellRange
        Friend Sub New(o As CellRange)
            Me.o = o
        End Sub
        Public Property Horizontal As SpreadsheetHorizontalAlignment
            Get
                Return CType([Enum].Parse(GetType(SpreadsheetHorizontalAlignment), o.R.FirstCell().Style.Alignment.Horizontal.ToString()), SpreadsheetHorizontalAlignment)
            End Get
            Set(value As SpreadsheetHorizontalAlignment)
                o.S.Alignment.Horizontal = CType([Enum].Parse(GetType(XLAlignmentHorizontalValues), value.ToString()), XLAlignmentHorizontalValues)
            End Set
        End Property
    End Class

    Public Class SpreadsheetFont
        Private ReadOnly o As CellRange
        Friend Sub New(o As CellRange)
            Me.o = o
        End Sub
        Public Property Bold As Boolean
            Get
                Return o.R.FirstCell().Style.Font.Bold
            End Get
            Set(value As Boolean)
                o.S.Font.Bold = value
            End Set
        End Property
        Public Property Size As Double
            Get
                Return o.R.FirstCell().Style.Font.FontSize
            End Get
            Set(value As Double)
                o.S.Font.FontSize = value
            End Set
        End Property
        Public Property Color As Color
            Get
                Return o.R.FirstCell().Style.Font.FontColor.Color
            End Get
            Set(value As Color)
                o.S.Font.FontColor = XLColor.FromColor(value)
            End Set
        End Property
    End Class

    Public Class Fill
        Private ReadOnly o As CellRange
        Friend Sub New(o As CellRange)
            Me.o = o
        End Sub
        Public Property BackgroundColor As Color
            Get
                Return o.R.FirstCell().Style.Fill.BackgroundColor.Color
            End Get
            Set(value As Color)
                o.S.Fill.BackgroundColor = XLColor.FromColor(value)
            End Set
        End Property
    End Class

    Public Class Borders
        Private ReadOnly o As CellRange
        Friend Sub New(o As CellRange)
            Me.o = o
            TopBorder = New Border(o, "Top") : BottomBorder = New Border(o, "Bottom") : LeftBorder = New Border(o, "Left") : RightBorder = New Border(o, "Right")
        End Sub
        Public ReadOnly Property TopBorder As Border
        Public ReadOnly Property BottomBorder As Border
        Public ReadOnly Property LeftBorder As Border
        Public ReadOnly Property RightBorder As Border
        Public Sub SetAllBorders(color As Color, style As BorderLineStyle)
            For Each b In {TopBorder, BottomBorder, LeftBorder, RightBorder}
                b.LineStyle = style : b.Color = color
            Next
            Dim bs = o.R.Style.Border
            bs.InsideBorder = Border.Map(style) : bs.InsideBorderColor = XLColor.FromColor(color)
        End Sub
    End Class

    ' One edge of a range: Top/Bottom/Left/Right of the range's outer cells.
    Public Class Border
        Private ReadOnly o As CellRange, side As String
        Friend Sub New(o As CellRange, side As String)
            Me.o = o : Me.side = side
        End Sub
        Friend Shared Function Map(s As BorderLineStyle) As XLBorderStyleValues
            Return CType([Enum].Parse(GetType(XLBorderStyleValues), s.ToString()), XLBorderStyleValues)
        End Function
        Private Function Edge() As IXLBorder
            Select Case side
                Case "Top" : Return o.R.FirstRow().Style.Border
                Case "Bottom" : Return o.R.LastRow().Style.Border
                Case "Left" : Return o.R.FirstColumn().Style.Border
                Case Else : Return o.R.LastColumn().Style.Border
            End Select
        End Function
        Public Property LineStyle As BorderLineStyle
            Get
                Dim b = o.R.FirstCell().Style.Border
                Dim v = If(side = "Top", b.TopBorder, If(side = "Bottom", b.BottomBorder, If(side = "Left", b.LeftBorder, b.RightBorder)))
                Return CType([Enum].Parse(GetType(BorderLineStyle), v.ToString()), BorderLineStyle)
            End Get
            Set(value As BorderLineStyle)
                Dim b = Edge()
                Select Case side
                    Case "Top" : b.TopBorder = Map(value)
                    Case "Bottom" : b.BottomBorder = Map(value)
                    Case "Left" : b.LeftBorder = Map(value)
                    Case Else : b.RightBorder = Map(value)
                End Select
            End Set
        End Property
        Public Property Color As Color
            Get
                Dim b = o.R.FirstCell().Style.Border
                Return If(side = "Top", b.TopBorderColor, If(side = "Bottom", b.BottomBorderColor, If(side = "Left", b.LeftBorderColor, b.RightBorderColor))).Color
            End Get
            Set(value As Color)
                Dim b = Edge(), c = XLColor.FromColor(value)
                Select Case side
                    Case "Top" : b.TopBorderColor = c
                    Case "Bottom" : b.BottomBorderColor = c
                    Case "Left" : b.LeftBorderColor = c
                    Case Else : b.RightBorderColor = c
                End Select
            End Set
        End Property
    End Class

End Namespace
