' Stand-in for tsWPF (the maker's WPF framework): Utilidades.Varias - the search-expression builder behind every search
' box (a System.Linq.Dynamic predicate from the typed text and the fields to look in) and the list-to-Excel export.
Imports System.Globalization
Imports System.Reflection
Imports System.Runtime.CompilerServices
Imports System.Text
Imports ClosedXML.Excel

Namespace tsWPF.Utilidades
    Public Module Varias
        ' Each word of Texto must match at least one field ("and"), or any word may match ("or"). Text fields match when
        ' they contain the word (case-insensitive), numeric fields when the word is that number, decimal fields that
        ' amount, date fields that date, exact fields when equal to the word. Values are written into the expression.
        ' A blank field name is no field.
        Public Function GeneraExpresionBusqueda(Texto As String, Optional camposnum As String() = Nothing, Optional campostext As String() = Nothing, Optional camposfecha As String() = Nothing, Optional camposexactos As String() = Nothing, Optional Modo As String = Nothing) As String
            Return Genera(Texto, camposnum, Nothing, campostext, camposfecha, camposexactos, Modo, Nothing)
        End Function

        ' The same with decimal fields, and the values as parameters @0, @1 ... returned in Valores; an amount stays written
        ' into the expression, so it is read in the type of its field (Double?, Decimal ...).
        Public Function GeneraExpresionBusqueda(Texto As String, camposnum As String(), camposdecimales As String(), campostext As String(), camposfecha As String(), ByRef Valores As Object(), camposexactos As String(), Modo As String) As String
            Dim l As New List(Of Object)
            Dim r = Genera(Texto, camposnum, camposdecimales, campostext, camposfecha, camposexactos, Modo, l)
            Valores = If(l.Count = 0, New Object() {Nothing}, l.ToArray)
            Return r
        End Function

        Private Function Genera(Texto As String, num As String(), dec As String(), txt As String(), fec As String(), exa As String(), Modo As String, parametros As List(Of Object)) As String
            Dim palabras = If(Texto, "").Split({" "c, ControlChars.Tab}, StringSplitOptions.RemoveEmptyEntries)
            Dim campos = Function(l As String()) If(l, {}).Where(Function(c) Not String.IsNullOrWhiteSpace(c)).ToArray
            num = campos(num) : dec = campos(dec) : txt = campos(txt) : fec = campos(fec) : exa = campos(exa)
            If palabras.Length = 0 Then Return "true"
            Dim union = If(String.IsNullOrEmpty(Modo), ModoConfigurado(), Modo.Trim.ToLower)
            Dim es = CultureInfo.GetCultureInfo("es-ES")
            Dim valor = Function(v As Object, literal As String) As String
                            If parametros Is Nothing Then Return literal
                            parametros.Add(v)
                            Return "@" & (parametros.Count - 1).ToString
                        End Function
            Dim porPalabra As New List(Of String)
            For Each p In palabras
                Dim o As New List(Of String)
                Dim mayus = p.ToUpper(es)
                For Each c In If(txt, {})
                    o.Add(String.Format("({0} != null and {0}.ToUpper().Contains({1}))", c, valor(mayus, Cadena(mayus))))
                Next
                For Each c In If(exa, {})
                    o.Add(String.Format("{0} = {1}", c, valor(p, Cadena(p))))
                Next
                Dim n As Long
                If num IsNot Nothing AndAlso Long.TryParse(p, NumberStyles.Integer, CultureInfo.InvariantCulture, n) Then
                    For Each c In num
                        o.Add(String.Format("{0} = {1}", c, valor(CInt(Math.Max(Math.Min(n, Integer.MaxValue), Integer.MinValue)), n.ToString(CultureInfo.InvariantCulture))))
                    Next
                End If
                Dim d As Decimal
                If dec IsNot Nothing AndAlso (Decimal.TryParse(p, NumberStyles.Number, es, d) OrElse Decimal.TryParse(p, NumberStyles.Number, CultureInfo.InvariantCulture, d)) Then
                    For Each c In dec
                        o.Add(Igual(c, d))
                    Next
                End If
                Dim f As Date
                If fec IsNot Nothing AndAlso Date.TryParse(p, es, DateTimeStyles.None, f) Then
                    For Each c In fec
                        o.Add(String.Format("{0} = {1}", c, valor(f.Date, String.Format("DateTime({0},{1},{2})", f.Year, f.Month, f.Day))))
                    Next
                End If
                porPalabra.Add(If(o.Count = 0, "false", "(" & String.Join(" or ", o) & ")"))
            Next
            Return String.Join(" " & If(union = "or", "or", "and") & " ", porPalabra)
        End Function

        ' Apart, so that only a search without a mode loads Configuracion (and WPF with it).
        Private Function ModoConfigurado() As String
            Return If(Configuracion.ModoBusquedaAND, "and", "or")
        End Function

        ' The field equal to an amount, in words that Dynamic LINQ reads alike for a Double or a Decimal field and in any
        ' culture (it parses a literal with decimals in the current one): whole numbers only, 123,45 -> field * 1000
        ' between 123449 and 123451.
        Private Function Igual(campo As String, d As Decimal) As String
            Dim escala = (Decimal.GetBits(d)(3) >> 16) And &HFF
            If escala = 0 Then Return String.Format(CultureInfo.InvariantCulture, "{0} = {1}", campo, d)
            Dim factor = CLng(10 ^ (escala + 1)), m = CLng(d * factor)
            Return String.Format(CultureInfo.InvariantCulture, "({0} * {1} > {2} and {0} * {1} < {3})", campo, factor, m - 1, m + 1)
        End Function

        Private Function Cadena(s As String) As String
            Return """" & s.Replace("""", """""") & """"
        End Function

        ' The list as an xlsx workbook: one column per public simple property of T (header = property name), one row per item.
        <Extension>
        Public Function IEnumerableAExcel(Of T)(Lista As IEnumerable(Of T), Optional Fichero As String = Nothing) As Byte()
            Dim datos = ListaAExcel(If(Lista, Enumerable.Empty(Of T)).Cast(Of Object).ToList, GetType(T))
            If Not String.IsNullOrEmpty(Fichero) Then IO.File.WriteAllBytes(Fichero, datos)
            Return datos
        End Function

        Friend Function ListaAExcel(filas As List(Of Object), Tipo As Type) As Byte()
            If Tipo Is Nothing OrElse Tipo Is GetType(Object) Then Tipo = If(filas.FirstOrDefault(Function(x) x IsNot Nothing)?.GetType, GetType(Object))
            Dim props = Tipo.GetProperties(BindingFlags.Public Or BindingFlags.Instance).Where(Function(p) p.CanRead AndAlso p.GetIndexParameters.Length = 0 AndAlso EsSimple(p.PropertyType)).ToList
            Using wb As New XLWorkbook
                Dim ws = wb.Worksheets.Add("Hoja1")
                For c = 0 To props.Count - 1
                    ws.Cell(1, c + 1).Value = props(c).Name
                    ws.Cell(1, c + 1).Style.Font.Bold = True
                Next
                Dim r = 2
                For Each f In filas
                    For c = 0 To props.Count - 1
                        Dim v = If(f Is Nothing, Nothing, props(c).GetValue(f))
                        If v IsNot Nothing Then
                            Dim celda = ws.Cell(r, c + 1)
                            If TypeOf v Is String OrElse TypeOf v Is Guid OrElse TypeOf v Is [Enum] OrElse TypeOf v Is Char Then
                                celda.SetValue(v.ToString)
                            ElseIf TypeOf v Is Boolean Then
                                celda.Value = CBool(v)
                            ElseIf TypeOf v Is Date Then
                                celda.Value = CDate(v)
                            ElseIf TypeOf v Is DateTimeOffset Then
                                celda.Value = CType(v, DateTimeOffset).DateTime
                            ElseIf TypeOf v Is TimeSpan Then
                                celda.Value = CType(v, TimeSpan)
                            Else
                                celda.Value = Convert.ToDouble(v, CultureInfo.InvariantCulture)
                            End If
                        End If
                    Next
                    r += 1
                Next
                If props.Count > 0 Then ws.Columns(1, props.Count).AdjustToContents()
                Using ms As New IO.MemoryStream
                    wb.SaveAs(ms)
                    Return ms.ToArray
                End Using
            End Using
        End Function

        Friend Function EsSimple(t As Type) As Boolean
            t = If(Nullable.GetUnderlyingType(t), t)
            Return t.IsPrimitive OrElse t.IsEnum OrElse t Is GetType(String) OrElse t Is GetType(Decimal) OrElse t Is GetType(Date) OrElse t Is GetType(DateTimeOffset) OrElse t Is GetType(TimeSpan) OrElse t Is GetType(Guid)
        End Function
    End Module
End Namespace
