' Stand-in for tsl5.Utilidades: menu-action tag parsing, type look-up by name, temporary file names, XML deserialisation,
' Spanish document normalisation, date-interval overlap and the month list.
' tsl5.Utilidades is a namespace holding a module, so "Utilidades.X" in a screen still means bdGestionSeltefen.Utilidades
' (a type wins over a namespace) and Imports tsl5.Utilidades yields the members below unqualified.
Imports System.IO
Imports System.Reflection
Imports System.Runtime.CompilerServices
Imports System.Xml.Serialization

Namespace tsl5.Utilidades
    Public Module FuncionesUtilidades
        ' Value of <ETIQUETA>valor</ETIQUETA> inside a menu action such as
        ' "<CLASE>FuncionesDinamicas</CLASE><SUB>AbrirAplicacion</SUB><PAR>ucPolizasSG</PAR><OPAR>x</OPAR>"; "" when absent.
        Public Function Ttagi(Texto As String, Etiqueta As String) As String
            If String.IsNullOrEmpty(Texto) OrElse String.IsNullOrEmpty(Etiqueta) Then Return ""
            Dim apertura = "<" & Etiqueta & ">"
            Dim i = Texto.IndexOf(apertura, StringComparison.OrdinalIgnoreCase)
            If i < 0 Then Return ""
            i += apertura.Length
            Dim f = Texto.IndexOf("</" & Etiqueta & ">", i, StringComparison.OrdinalIgnoreCase)
            If f < 0 Then f = Texto.IndexOf("<"c, i)
            If f < 0 Then f = Texto.Length
            Return Texto.Substring(i, f - i).Trim()
        End Function

        ' A type of any loaded assembly, by full name or by its bare name ("FuncionesDinamicas"), ignoring case;
        ' the entry assembly is searched first. Nothing when not found.
        Public Function FindType(Nombre As String) As Type
            If String.IsNullOrWhiteSpace(Nombre) Then Return Nothing
            Nombre = Nombre.Trim()
            Dim ensamblados = AppDomain.CurrentDomain.GetAssemblies().
                OrderBy(Function(a) If(a Is Assembly.GetEntryAssembly(), 0, 1)).ToList()
            For Each a In ensamblados
                Dim t = a.GetType(Nombre, False, True)
                If t IsNot Nothing Then Return t
            Next
            For Each a In ensamblados
                Dim tipos As Type()
                Try
                    tipos = a.GetTypes()
                Catch ex As ReflectionTypeLoadException
                    tipos = ex.Types.Where(Function(x) x IsNot Nothing).ToArray()
                Catch
                    Continue For
                End Try
                Dim t = tipos.FirstOrDefault(Function(x) String.Equals(x.Name, Nombre, StringComparison.OrdinalIgnoreCase) OrElse
                    (x.FullName IsNot Nothing AndAlso x.FullName.EndsWith("." & Nombre, StringComparison.OrdinalIgnoreCase)))
                If t IsNot Nothing Then Return t
            Next
            Return Nothing
        End Function

        ' Directorio\Nombre.Extension, or Directorio\Nombre (n).Extension with the first n that does not exist yet.
        Public Function ObtieneFicheroNoExistente(Directorio As String, Nombre As String, Extension As String) As String
            If Not Directory.Exists(Directorio) Then Directory.CreateDirectory(Directorio)
            Dim ext = If(Extension, "").Trim().TrimStart("."c)
            Dim sufijo = If(ext = "", "", "." & ext)
            Dim ruta = Path.Combine(Directorio, Nombre & sufijo)
            Dim n = 1
            While File.Exists(ruta)
                ruta = Path.Combine(Directorio, $"{Nombre} ({n}){sufijo}")
                n += 1
            End While
            Return ruta
        End Function

        ' A new, empty directory with a random name under the temporary folder (under Temp\Prefijo when given);
        ' returned without a trailing separator, as the callers append "\" & name.
        Public Function ObtieneDirectorioAleatorio(Optional Prefijo As String = "") As String
            Dim baseDir = Path.GetTempPath()
            If Not String.IsNullOrEmpty(Prefijo) Then baseDir = Path.Combine(baseDir, Prefijo)
            Dim ruta = Path.Combine(baseDir, Path.GetRandomFileName().Replace(".", ""))
            Directory.CreateDirectory(ruta)
            Return ruta.TrimEnd(Path.DirectorySeparatorChar)
        End Function

        ' A path that does not exist yet in the temporary folder, with the given extension ("pdf" or ".pdf").
        Public Function ObtieneFicheroAleatorio(Extension As String) As String
            Dim ext = If(Extension, "").Trim().TrimStart("."c)
            Dim ruta As String
            Do
                ruta = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N") & If(ext = "", "", "." & ext))
            Loop While File.Exists(ruta)
            Return ruta
        End Function

        ' Writes the bytes to Fichero (creating its folder); an existing file is replaced only when Sobrescribir.
        Public Sub ByteArrayAFichero(Datos As Byte(), Fichero As String, Sobrescribir As Boolean)
            If Not Sobrescribir AndAlso File.Exists(Fichero) Then Throw New IOException($"El fichero {Fichero} ya existe")
            Dim dir = Path.GetDirectoryName(Fichero)
            If Not String.IsNullOrEmpty(dir) AndAlso Not Directory.Exists(dir) Then Directory.CreateDirectory(dir)
            File.WriteAllBytes(Fichero, If(Datos, New Byte() {}))
        End Sub

        ' Reads an XML file into an object of the given type (e.g. a SEPA status report).
        Public Function DeserializaFichero(Fichero As String, Tipo As Type) As Object
            Using fs = File.OpenRead(Fichero)
                Return New XmlSerializer(Tipo).Deserialize(fs)
            End Using
        End Function

        ' Reads an XML snapshot (logs.LogXML, stored as bytes) into an object of the given type.
        Public Function deserializar(Xml As Byte(), Tipo As Type) As Object
            Using ms As New MemoryStream(Xml)
                Return New XmlSerializer(Tipo).Deserialize(ms)
            End Using
        End Function

        Public Function deserializar(Xml As String, Tipo As Type) As Object
            Using sr As New StringReader(Xml)
                Return New XmlSerializer(Tipo).Deserialize(sr)
            End Using
        End Function

        ' The normalised identity document: upper case without spaces, dots or dashes; a DNI or NIE typed without its
        ' check letter gets it appended (8 digits for a DNI, left-padded with zeros).
        Public Function CalculoLetraCif(Documento As Object) As String
            If Documento Is Nothing Then Return ""
            Dim d = New String(Documento.ToString().ToUpperInvariant().Where(Function(c) Not " .-/".Contains(c)).ToArray())
            If d = "" Then Return d
            If d.All(AddressOf Char.IsDigit) AndAlso d.Length <= 8 Then
                d = d.PadLeft(8, "0"c)
                Return d & ValidarDocumentoIdentidad.LetraDNI(CLng(d))
            End If
            If "XYZ".Contains(d(0)) AndAlso d.Length >= 2 AndAlso d.Length <= 8 AndAlso d.Skip(1).All(AddressOf Char.IsDigit) Then
                Dim cuerpo = d.Substring(1).PadLeft(7, "0"c)
                Return d(0) & cuerpo & ValidarDocumentoIdentidad.LetraDNI(CLng("XYZ".IndexOf(d(0)).ToString() & cuerpo))
            End If
            Return d
        End Function

        ' Whether [Inicio1, Fin1] and [Inicio2, Fin2] overlap; a missing end is open. With IncluirExtremos False, ranges
        ' that only touch (one ends the day the other starts, as a renewal does) do not count.
        Public Function IntervalosFechasCoincidentes(Inicio1 As Date?, Fin1 As Date?, Inicio2 As Date?, Fin2 As Date?, IncluirExtremos As Boolean) As Boolean
            Dim i1 = If(Inicio1, Date.MinValue), f1 = If(Fin1, Date.MaxValue)
            Dim i2 = If(Inicio2, Date.MinValue), f2 = If(Fin2, Date.MaxValue)
            If IncluirExtremos Then Return i1 <= f2 AndAlso i2 <= f1
            Return i1 < f2 AndAlso i2 < f1
        End Function

        ' Same as tsl5.Extensiones.StringExtensions.NothingAVacio, for ucPolizaSG.EjecutarAccion, which calls .NothingAVacio with
        ' only Imports tsl5 and tsl5.Utilidades.
        <Extension>
        Public Function NothingAVacio(Texto As String) As String
            Return If(Texto, "")
        End Function

        ' "Enero" … "Diciembre".
        Public Function Meses() As List(Of String)
            Dim c = Globalization.CultureInfo.GetCultureInfo("es-ES")
            Return Enumerable.Range(1, 12).Select(Function(m) c.TextInfo.ToTitleCase(c.DateTimeFormat.GetMonthName(m))).ToList()
        End Function
    End Module
End Namespace

Namespace tsl5.funciones_generales
    ' ProcesosYListados.CarteraAgenteYRepeticionCartas calls ObtieneFicheroNoExistente unqualified with, of the tsl5 namespaces, only tsl5,
    ' tsl5.funciones_generales and the extension modules imported: the same routine as tsl5.Utilidades'.
    Public Module FuncionesGenerales
        Public Function ObtieneFicheroNoExistente(Directorio As String, Nombre As String, Extension As String) As String
            Return Utilidades.ObtieneFicheroNoExistente(Directorio, Nombre, Extension)
        End Function
    End Module
End Namespace
