' Stand-in for tsWPF (the maker's WPF framework): Rutinas, tag parsing of menu/parameter strings and type look-up by name.
Namespace tsWPF
    Public Module Rutinas
        ' The value of <Tag> in Texto: up to </Tag>, else up to the next "<" or Separador; "" when the tag is absent.
        Public Function Ttagi(Texto As String, Tag As String, Optional Separador As String = Nothing) As String
            If String.IsNullOrEmpty(Texto) OrElse String.IsNullOrEmpty(Tag) Then Return ""
            Dim abre = "<" & Tag & ">"
            Dim i = Texto.IndexOf(abre, StringComparison.OrdinalIgnoreCase)
            If i < 0 Then Return ""
            i += abre.Length
            Dim fin = Texto.IndexOf("</" & Tag & ">", i, StringComparison.OrdinalIgnoreCase)
            If fin < 0 Then
                fin = Texto.IndexOf("<", i)
                If Not String.IsNullOrEmpty(Separador) Then
                    Dim s = Texto.IndexOf(Separador, i, StringComparison.Ordinal)
                    If s >= 0 AndAlso (fin < 0 OrElse s < fin) Then fin = s
                End If
                If fin < 0 Then fin = Texto.Length
            End If
            Return Texto.Substring(i, fin - i).Trim
        End Function

        ' A type by full or simple name (case-insensitive) among the loaded assemblies, the entry assembly first.
        Public Function FindType(Nombre As String) As Type
            If String.IsNullOrEmpty(Nombre) Then Return Nothing
            Dim t = Type.GetType(Nombre, False, True)
            If t IsNot Nothing Then Return t
            Dim ensamblados = AppDomain.CurrentDomain.GetAssemblies.OrderBy(Function(a) If(a Is Reflection.Assembly.GetEntryAssembly, 0, 1))
            For Each a In ensamblados
                Dim tipos As Type()
                Try
                    tipos = a.GetTypes
                Catch ex As Reflection.ReflectionTypeLoadException
                    tipos = ex.Types.Where(Function(x) x IsNot Nothing).ToArray
                End Try
                t = tipos.FirstOrDefault(Function(x) String.Equals(x.FullName, Nombre, StringComparison.OrdinalIgnoreCase))
                If t Is Nothing Then t = tipos.FirstOrDefault(Function(x) String.Equals(x.Name, Nombre, StringComparison.OrdinalIgnoreCase))
                If t IsNot Nothing Then Return t
            Next
            Return Nothing
        End Function
    End Module
End Namespace
