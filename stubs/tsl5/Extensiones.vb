' Stand-in for tsl5.Extensiones: the string and object extension methods the screens call.
Imports System.Globalization
Imports System.Runtime.CompilerServices
Imports System.Text.RegularExpressions

Namespace tsl5.Extensiones
    Public Module StringExtensions
        ' The text without accents or other combining marks ("Camión" -> "Camion"), for accent-insensitive searches.
        <Extension>
        Public Function RemoveDiacritics(Texto As String) As String
            If Texto Is Nothing Then Return Nothing
            Return New String(Texto.Normalize(Text.NormalizationForm.FormD).Where(Function(c) CharUnicodeInfo.GetUnicodeCategory(c) <> UnicodeCategory.NonSpacingMark).ToArray).Normalize(Text.NormalizationForm.FormC)
        End Function

        <Extension>
        Public Function NothingAVacio(Texto As String) As String
            Return If(Texto, "")
        End Function

        ' The first Longitud characters (the whole text when shorter; Nothing stays Nothing).
        <Extension>
        Public Function Acortar(Texto As String, Longitud As Integer) As String
            If Texto Is Nothing OrElse Texto.Length <= Longitud Then Return Texto
            Return Texto.Substring(0, Math.Max(0, Longitud))
        End Function

        ' A valid CIF, i.e. a legal person: the callers split policyholders into legal (valid CIF) and natural persons.
        <Extension>
        Public Function EsCIFValido(Texto As String) As Boolean
            Return ValidarDocumentoIdentidad.CifCorrecto(ValidarDocumentoIdentidad.Normaliza(Texto))
        End Function

        ' A valid NIF of a person: DNI, NIE or K/L/M NIF.
        <Extension>
        Public Function EsDNIValido(Texto As String) As Boolean
            Dim d = ValidarDocumentoIdentidad.Normaliza(Texto)
            Return ValidarDocumentoIdentidad.TipoDe(d) <> ValidarDocumentoIdentidad.TiposDocumentosEnum.Cif AndAlso ValidarDocumentoIdentidad.NifCorrecto(d)
        End Function

        <Extension>
        Public Function TipoDocumentoIdentidad(Texto As String) As ValidarDocumentoIdentidad.TiposDocumentosEnum
            Return ValidarDocumentoIdentidad.TipoDe(ValidarDocumentoIdentidad.Normaliza(Texto))
        End Function

        Private ReadOnly PatronEmail As New Regex("^[A-Za-z0-9._%+'-]+@[A-Za-z0-9-]+(\.[A-Za-z0-9-]+)*\.[A-Za-z]{2,}$")

        <Extension>
        Public Function EsEmailValido(Texto As String) As Boolean
            Return Texto IsNot Nothing AndAlso PatronEmail.IsMatch(Texto.Trim())
        End Function

        ' One or more addresses separated by ";" or ","; every one must be valid.
        <Extension>
        Public Function EsListaEmailsValida(Texto As String) As Boolean
            If String.IsNullOrWhiteSpace(Texto) Then Return False
            Dim partes = Texto.Split({";"c, ","c}).Select(Function(x) x.Trim()).Where(Function(x) x <> "").ToList()
            Return partes.Count > 0 AndAlso partes.All(Function(x) EsEmailValido(x))
        End Function

        ' Nine digits starting with 6, 7, 8 or 9, optionally after +34, 0034 or 34; spaces, dots and dashes ignored.
        <Extension>
        Public Function EsNumeroTelefonoEspañolValido(Texto As String) As Boolean
            Dim t = NumeroNacional(Texto)
            Return t.Length = 9 AndAlso t.All(AddressOf Char.IsDigit) AndAlso "6789".Contains(t(0))
        End Function

        ' A Spanish mobile (SMS recipient): as above, starting with 6 or 7.
        <Extension>
        Public Function EsNumeroTelefonoMovilEspañolValido(Texto As String) As Boolean
            Return EsNumeroTelefonoEspañolValido(Texto) AndAlso "67".Contains(NumeroNacional(Texto)(0))
        End Function

        Private Function NumeroNacional(Texto As String) As String
            If Texto Is Nothing Then Return ""
            Dim t = New String(Texto.Where(Function(c) Not " .-()".Contains(c)).ToArray())
            If t.StartsWith("+34") Then
                t = t.Substring(3)
            ElseIf t.StartsWith("0034") Then
                t = t.Substring(4)
            ElseIf t.Length = 11 AndAlso t.StartsWith("34") Then
                t = t.Substring(2)
            End If
            Return t
        End Function

        ' A compact date: yyyyMMdd when AñoPrimero, else ddMMyyyy (the bank files' fields). Nothing when not a date.
        <Extension>
        Public Function FechaStringADate(Texto As String, AñoPrimero As Boolean) As Date?
            Dim f As Date
            If Texto IsNot Nothing AndAlso Date.TryParseExact(Texto.Trim(), If(AñoPrimero, "yyyyMMdd", "ddMMyyyy"), CultureInfo.InvariantCulture, DateTimeStyles.None, f) Then Return f
            Return Nothing
        End Function
    End Module

    Public Module ObjetExtensions
        ' The object's text, or "" for Nothing (search boxes' EditValue).
        <Extension>
        Public Function ObjetoNothingAVacio(Valor As Object) As String
            Return If(Valor Is Nothing OrElse TypeOf Valor Is DBNull, "", Valor.ToString())
        End Function
    End Module

    Public Module FechaExtensions
        ' The date and time as text, or "" for an unset date (Nothing).
        <Extension>
        Public Function FechaHoraAstring(Fecha As Date) As String
            If Fecha = Nothing Then Return ""
            Return Fecha.ToString("dd/MM/yyyy HH:mm:ss", CultureInfo.InvariantCulture)
        End Function
    End Module
End Namespace
