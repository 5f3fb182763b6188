' Stand-in for tsl5.Bancos: IBAN and Spanish account (CCC) check digits, the direct-debit codes, and the data the
' remittance screen fills for a SEPA 19.14 direct-debit file (written by tsl5.SEPA1914xml).
Namespace tsl5.Bancos
    Public Module Genericas
        Private ReadOnly LongitudIBAN As New Dictionary(Of String, Integer) From {
            {"AD", 24}, {"AT", 20}, {"BE", 16}, {"BG", 22}, {"CH", 21}, {"CY", 28}, {"CZ", 24}, {"DE", 22}, {"DK", 18}, {"EE", 20},
            {"ES", 24}, {"FI", 18}, {"FR", 27}, {"GB", 22}, {"GI", 23}, {"GR", 27}, {"HR", 21}, {"HU", 28}, {"IE", 22}, {"IS", 26},
            {"IT", 27}, {"LI", 21}, {"LT", 20}, {"LU", 20}, {"LV", 21}, {"MC", 27}, {"MT", 31}, {"NL", 18}, {"NO", 15}, {"PL", 28},
            {"PT", 25}, {"RO", 24}, {"SE", 24}, {"SI", 19}, {"SK", 24}, {"SM", 27}}

        ' ISO 13616: country letters, two check digits, BBAN; moving the first four characters to the end and reading letters
        ' as 10..35 must leave 1 modulo 97. Spaces are ignored; the length must be the country's where it is known.
        Public Function IBANCorrecto(IBAN As String) As Boolean
            If IBAN Is Nothing Then Return False
            Dim i = IBAN.Replace(" ", "").ToUpperInvariant()
            If i.Length < 15 OrElse i.Length > 34 OrElse Not i.All(AddressOf Char.IsLetterOrDigit) Then Return False
            If Not (Char.IsLetter(i(0)) AndAlso Char.IsLetter(i(1)) AndAlso Char.IsDigit(i(2)) AndAlso Char.IsDigit(i(3))) Then Return False
            Dim longitud As Integer
            If LongitudIBAN.TryGetValue(i.Substring(0, 2), longitud) AndAlso i.Length <> longitud Then Return False
            Return Modulo97(i.Substring(4) & i.Substring(0, 4)) = 1
        End Function

        ' The two CCC control digits: the first over "00" + bank + branch, the second over the 10-digit account, each
        ' 11 - (sum of digit x weight 1,2,4,8,5,10,9,7,3,6) mod 11, where 11 gives 0 and 10 gives 1.
        Public Function CalcularDigitoControlBancario(Entidad As String, Oficina As String, Cuenta As String) As String
            Return DigitoCCC("00" & Entidad.Trim().PadLeft(4, "0"c) & Oficina.Trim().PadLeft(4, "0"c)).ToString() &
                   DigitoCCC(Cuenta.Trim().PadLeft(10, "0"c)).ToString()
        End Function

        ' Country + check digits + bank + branch + CCC digits + account, the check digits being 98 - (BBAN + country + "00") mod 97.
        Public Function CalcularIBAN(Pais As String, Entidad As String, Oficina As String, DigitoControl As String, Cuenta As String) As String
            Dim bban = Entidad.Trim().PadLeft(4, "0"c) & Oficina.Trim().PadLeft(4, "0"c) & DigitoControl.Trim().PadLeft(2, "0"c) & Cuenta.Trim().PadLeft(10, "0"c)
            Dim p = Pais.Trim().ToUpperInvariant()
            Return p & (98 - Modulo97(bban & p & "00")).ToString("00") & bban
        End Function

        Private Function DigitoCCC(Digitos As String) As Integer
            Dim pesos = {1, 2, 4, 8, 5, 10, 9, 7, 3, 6}
            Dim suma = 0
            For k = 0 To 9
                suma += (AscW(Digitos(k)) - 48) * pesos(k)
            Next
            Dim d = 11 - suma Mod 11
            Return If(d = 11, 0, If(d = 10, 1, d))
        End Function

        ' Text with letters read as A=10 … Z=35, modulo 97 (also used for the SEPA creditor identifier).
        Friend Function Modulo97(Texto As String) As Integer
            Dim r = 0
            For Each c In Texto.ToUpperInvariant()
                If Char.IsDigit(c) Then
                    r = (r * 10 + AscW(c) - 48) Mod 97
                ElseIf c >= "A"c AndAlso c <= "Z"c Then
                    r = (r * 100 + AscW(c) - 55) Mod 97
                End If
            Next
            Return r
        End Function
    End Module

    ' Sequence type of a direct debit (ISO 20022 SeqTp): the program's remittances are one-off.
    Public Enum TiposAdeudosEnum
        OOFF
    End Enum

    ' Category purpose of the collection (ISO 20022 CtgyPurp code), as the remittance sets it.
    Public Enum CategoriaPropositoEnum
        CBCT
    End Enum
End Namespace

Namespace tsl5.Bancos.SEPA
    Public Class CuentaBancaria
        Public Property IBAN As String
        Public Property BIC As String

        ' Bank code of a Spanish IBAN (characters 5 to 8), as the screens look banks up by it.
        Public ReadOnly Property EntidadBancariaEspaña As String
            Get
                Dim i = If(IBAN, "").Replace(" ", "").ToUpperInvariant()
                Return If(i.StartsWith("ES") AndAlso i.Length >= 8, i.Substring(4, 4), "")
            End Get
        End Property
    End Class

    Public Class DatosFichero
        Public Property ReferenciaIdentificativa As String
        Public Property FechaSoporte As Date
        Public Property FechaCargo As Date
        Public Property Presentador As DatosPresentador
        Public Property Acreedores As New List(Of DatosAcreedor)
    End Class

    Public Class DatosPresentador
        Public Property Nombre As String
        Public Property NIF As String
        Public Property Sufijo As String
        Public Property EntidadReceptora As String
        Public Property Oficina As String
    End Class

    Public Class DatosAcreedor
        Public Property Nombre As String
        Public Property NIF As String
        Public Property Sufijo As String
        Public Property CuentaAbono As New CuentaBancaria
        Public Property CodigoPais As String
        Public Property Direccion As String
        Public Property CodigoPostal As String
        Public Property Municipio As String
        Public Property Provincia As String
        Public Property FechaCobro As Date
        Public Property Libre1 As String
        Public Property Libre2 As String
        Public Property DatosRecibo As New List(Of DatosRecibo)
    End Class

    ' One collection. "Deudor" is the debtor (account holder); "TitularDomiciliacion" the party the debt belongs to
    ' (ISO UltmtDbtr); "UltimoAcreedor" the ultimate creditor. TipoIdentificacion*: "1" organisation, "2" person.
    Public Class DatosRecibo
        Public Property CodigoReferencia As String
        Public Property CodigoReferenciaMandato As String
        Public Property FechaMandato As Date
        Public Property Importe As Decimal
        Public Property TipoAdeudo As TiposAdeudosEnum
        Public Property CategoriaProposito As CategoriaPropositoEnum?
        Public Property PropositoAdeudo As String
        Public Property Concepto As String
        Public Property CuentaAdeudo As New CuentaBancaria
        Public Property NombreDeudor As String
        Public Property CodigoPaisDeudor As String
        Public Property DireccionDeudor1 As String
        Public Property DireccionDeudor2 As String
        Public Property DireccionDeudor3 As String
        Public Property TipoIdentificacionDeudor As String
        Public Property IdentificacionDeudor As String
        Public Property IdentificacionDeudorEmisorCodigo As String
        Public Property NombreTitularDomiciliacion As String
        Public Property TITitularDomiciliacion As String
        Public Property IdentificacionTitularDomiciliacion As String
        Public Property IdentificacionTitularDomiciliacionEmisorCodigo As String
        Public Property NombreUltimoAcreedor As String
        Public Property TipoIdentificacionUltimoAcreedor As String
        Public Property IdentificacionUltimoAcreedor As String
        Public Property IdentificacionUltimoAcreedorEmisorCodigo As String
        Public Property Libre As String
        Public Property Libre2 As String
    End Class
End Namespace

Namespace tsl5.Bancos.SEPA.Utilidades
    Public Module FuncionesSEPA
        ' ISO 8601 date and time without fraction, the form of the files' CreDtTm (also used in message references).
        Public Function FechaHoraSEPA(Fecha As Date) As String
            Return Fecha.ToString("yyyy-MM-ddTHH:mm:ss", Globalization.CultureInfo.InvariantCulture)
        End Function
    End Module
End Namespace
