' Shared pieces of the SEPA XML writers below (stand-ins for tsl5.SEPA1914xml and tsl5.SEPA3414): the SEPA character
' set, amounts, dates, party identification and the creditor identifier.
Imports System.Globalization
Imports System.Text
Imports System.Xml.Linq

Namespace tsl5
    Friend Module XmlSEPA
        Friend Function Importe(Valor As Decimal) As String
            Return Math.Round(Valor, 2, MidpointRounding.AwayFromZero).ToString("0.00", CultureInfo.InvariantCulture)
        End Function

        Friend Function Fecha(Valor As Date) As String
            Return Valor.ToString("yyyy-MM-dd", CultureInfo.InvariantCulture)
        End Function

        ' The Latin set the EPC guidelines allow, plus Ñ and Ç that Spanish banks accept: accents are dropped and any other
        ' character becomes a space; the result is trimmed and cut to Maximo characters.
        Friend Function Texto(Valor As String, Maximo As Integer) As String
            If Valor Is Nothing Then Return ""
            Dim sb As New StringBuilder()
            For Each c In Valor.Normalize(NormalizationForm.FormC)
                If "ñÑçÇ".Contains(c) OrElse (c < ChrW(128) AndAlso (Char.IsLetterOrDigit(c) OrElse "/-?:().,'+ ".Contains(c))) Then
                    sb.Append(c)
                Else
                    Dim base = c.ToString().Normalize(NormalizationForm.FormD)(0)
                    sb.Append(If(base < ChrW(128) AndAlso Char.IsLetter(base), base, " "c))
                End If
            Next
            Dim t = sb.ToString().Trim()
            Return If(t.Length > Maximo, t.Substring(0, Maximo).TrimEnd(), t)
        End Function

        Friend Function Limpio(Valor As String) As String
            Return If(Valor, "").Replace(" ", "").ToUpperInvariant()
        End Function

        ' SEPA creditor identifier (EPC262): country, check digits over NIF + country + "00" (letters as 10..35), the
        ' 3-character business code and the NIF, e.g. ES + dd + 000 + B12345678.
        Friend Function IdentificadorAcreedor(NIF As String, Sufijo As String, Optional Pais As String = "ES") As String
            Dim nifLimpio = Limpio(NIF)
            Dim p = If(String.IsNullOrWhiteSpace(Pais), "ES", Pais.Trim().ToUpperInvariant())
            Dim control = 98 - Bancos.Modulo97(nifLimpio & p & "00")
            Return p & control.ToString("00") & If(String.IsNullOrWhiteSpace(Sufijo), "000", Sufijo.Trim()).PadLeft(3, "0"c) & nifLimpio
        End Function

        ' <Id> of a party: OrgId for an organisation (tipo "1"), PrvtId for a person (tipo "2"), with Othr/Id and Issr.
        Friend Function Identificacion(ns As XNamespace, Tipo As String, Id As String, Emisor As String) As XElement
            Dim othr = New XElement(ns + "Othr", New XElement(ns + "Id", Texto(Id, 35)),
                                    If(String.IsNullOrWhiteSpace(Emisor), Nothing, New XElement(ns + "Issr", Texto(Emisor, 35))))
            Return New XElement(ns + "Id", New XElement(ns + If(Tipo = "2", "PrvtId", "OrgId"), othr))
        End Function

        ' Tipo "1"/"2" from the document: a CIF is an organisation, anything else a person.
        Friend Function TipoPorDocumento(Documento As String) As String
            Return If(ValidarDocumentoIdentidad.TipoDe(ValidarDocumentoIdentidad.Normaliza(Documento)) = ValidarDocumentoIdentidad.TiposDocumentosEnum.Cif, "1", "2")
        End Function

        ' <FinInstnId> with the BIC, or Othr/Id NOTPROVIDED when the BIC is unknown (IBAN-only payments).
        Friend Function Entidad(ns As XNamespace, Nombre As String, BIC As String) As XElement
            Dim b = Limpio(BIC)
            Return New XElement(ns + Nombre, New XElement(ns + "FinInstnId",
                If(b <> "", New XElement(ns + "BIC", b), New XElement(ns + "Othr", New XElement(ns + "Id", "NOTPROVIDED")))))
        End Function

        Friend Function Cuenta(ns As XNamespace, Nombre As String, IBAN As String) As XElement
            Return New XElement(ns + Nombre, New XElement(ns + "Id", New XElement(ns + "IBAN", Limpio(IBAN))))
        End Function

        ' <PstlAdr> with the country and the non-empty address lines (at most two, 70 characters each, per the EPC).
        Friend Function Direccion(ns As XNamespace, Pais As String, ParamArray Lineas As String()) As XElement
            Dim ls = Lineas.Select(Function(l) Texto(l, 70)).Where(Function(l) l <> "").Take(2).ToList()
            If String.IsNullOrWhiteSpace(Pais) AndAlso ls.Count = 0 Then Return Nothing
            Return New XElement(ns + "PstlAdr",
                If(String.IsNullOrWhiteSpace(Pais), Nothing, New XElement(ns + "Ctry", Pais.Trim().ToUpperInvariant())),
                ls.Select(Function(l) New XElement(ns + "AdrLine", l)))
        End Function

        Friend Sub Guarda(Documento As XDocument, Fichero As String, Sobrescribir As Boolean)
            If Not Sobrescribir AndAlso IO.File.Exists(Fichero) Then Throw New IO.IOException($"El fichero {Fichero} ya existe")
            Dim ajustes As New Xml.XmlWriterSettings With {.Encoding = New UTF8Encoding(False), .Indent = True}
            Using w = Xml.XmlWriter.Create(Fichero, ajustes)
                Documento.Save(w)
            End Using
        End Sub
    End Module
End Namespace
