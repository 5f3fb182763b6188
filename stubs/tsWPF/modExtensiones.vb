' Stand-in for tsWPF (the maker's WPF framework): modExtensiones - grid columns for every field of a type, the field
' names of a type, and a JPEG picture of a window or control.
Imports System.Reflection
Imports System.Runtime.CompilerServices
Imports System.Windows
Imports System.Windows.Media
Imports System.Windows.Media.Imaging
Imports DevExpress.Xpf.Grid

Namespace tsWPF
    Public Module modExtensiones
        ' Adds a column for each simple public property of Tipo that the grid has no column for yet.
        <Extension>
        Public Sub AgregaTodosCampos(gc As GridControl, Tipo As Type, Optional Visibles As Boolean = True, Optional SoloLectura As Boolean = False)
            Dim existentes = New HashSet(Of String)(gc.Columns.Select(Function(c) c.FieldName), StringComparer.OrdinalIgnoreCase)
            For Each n In ObtieneCampos(Tipo)
                ' Fields added hidden wait for a saved layout or the column chooser, which this stand-in lacks: they are shown.
                If existentes.Add(n) Then gc.Columns.Add(New GridColumn With {.FieldName = n, .Header = n, .Visible = True, .ReadOnly = SoloLectura})
            Next
        End Sub

        ' The names of the simple public properties (no navigations or collections) of Tipo.
        Public Function ObtieneCampos(Tipo As Type) As List(Of String)
            Return Tipo.GetProperties(BindingFlags.Public Or BindingFlags.Instance).Where(Function(p) p.CanRead AndAlso p.GetIndexParameters.Length = 0 AndAlso Utilidades.Varias.EsSimple(p.PropertyType)).Select(Function(p) p.Name).ToList
        End Function

        ' A JPEG of what Elemento shows, scaled by Escala, at quality Calidad (1-100).
        Public Function ObtieneImagen(Elemento As Visual, Escala As Double, Calidad As Integer) As Byte()
            Dim fe = TryCast(Elemento, FrameworkElement)
            Dim ancho = If(fe IsNot Nothing, fe.ActualWidth, 800), alto = If(fe IsNot Nothing, fe.ActualHeight, 600)
            If ancho <= 0 OrElse alto <= 0 Then Return Nothing
            Dim rtb As New RenderTargetBitmap(CInt(Math.Ceiling(ancho * Escala)), CInt(Math.Ceiling(alto * Escala)), 96 * Escala, 96 * Escala, PixelFormats.Pbgra32)
            rtb.Render(Elemento)
            Dim enc As New JpegBitmapEncoder With {.QualityLevel = Math.Max(1, Math.Min(100, Calidad))}
            enc.Frames.Add(BitmapFrame.Create(rtb))
            Using ms As New IO.MemoryStream
                enc.Save(ms)
                Return ms.ToArray
            End Using
        End Function
    End Module
End Namespace
