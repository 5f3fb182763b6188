' Stand-in for tsl5.ValidarDocumentoIdentidad: checks a Spanish NIF (DNI and K/L/M), NIE or CIF by its control character.
Namespace tsl5
    Public Class ValidarDocumentoIdentidad
        Public Enum TiposDocumentosEnum
            Desconocido
            Nif
            Nie
            Cif
        End Enum

        Private Const LetrasDNI As String = "TRWAGMYFPDXBNJZSQVHLCKE"
        Private ReadOnly _tipo As TiposDocumentosEnum
        Private ReadOnly _correcto As Boolean

        Public Sub New(Documento As String)
            Dim d = Normaliza(Documento)
            _tipo = TipoDe(d)
            Select Case _tipo
                Case TiposDocumentosEnum.Nif, TiposDocumentosEnum.Nie : _correcto = NifCorrecto(d)
                Case TiposDocumentosEnum.Cif : _correcto = CifCorrecto(d)
            End Select
        End Sub

        Public Shared Function CompruebaNif(Documento As String) As ValidarDocumentoIdentidad
            Return New ValidarDocumentoIdentidad(Documento)
        End Function

        Public ReadOnly Property EsCorrecto As Boolean
            Get
                Return _correcto
            End Get
        End Property

        Friend Shared Function Normaliza(Documento As String) As String
            If Documento Is Nothing Then Return ""
            Return New String(Documento.ToUpperInvariant().Where(Function(c) Not " .-/".Contains(c)).ToArray())
        End Function

        ' By its first character: digit or K/L/M a NIF of a person, X/Y/Z a NIE, any other organisation letter a CIF.
        Friend Shared Function TipoDe(d As String) As TiposDocumentosEnum
            If d.Length <> 9 Then Return TiposDocumentosEnum.Desconocido
            Dim c = d(0)
            If Char.IsDigit(c) OrElse "KLM".Contains(c) Then Return TiposDocumentosEnum.Nif
            If "XYZ".Contains(c) Then Return TiposDocumentosEnum.Nie
            If "ABCDEFGHJNPQRSUVW".Contains(c) Then Return TiposDocumentosEnum.Cif
            Return TiposDocumentosEnum.Desconocido
        End Function

        Friend Shared Function LetraDNI(Numero As Long) As Char
            Return LetrasDNI(CInt(Numero Mod 23))
        End Function

        ' DNI: 8 digits + letter of (number mod 23); NIE: X/Y/Z read as 0/1/2; K/L/M: the 7 digits give the letter.
        Friend Shared Function NifCorrecto(d As String) As Boolean
            If d.Length <> 9 OrElse Not Char.IsLetter(d(8)) Then Return False
            Dim cuerpo As String
            Select Case d(0)
                Case "X"c, "Y"c, "Z"c : cuerpo = "XYZ".IndexOf(d(0)).ToString() & d.Substring(1, 7)
                Case "K"c, "L"c, "M"c : cuerpo = d.Substring(1, 7)
                Case Else : cuerpo = d.Substring(0, 8)
            End Select
            If Not cuerpo.All(AddressOf Char.IsDigit) Then Return False
            Return LetraDNI(CLng(cuerpo)) = d(8)
        End Function

        ' CIF: letter + 7 digits + control. Digits in even places add up as they are, those in odd places doubled with
        ' their digits summed; control digit = (10 - sum mod 10) mod 10, or the letter "JABCDEFGHI"(that digit).
        ' K, P, Q, S, N and W take the letter; A, B, E and H the digit; the rest either.
        Friend Shared Function CifCorrecto(d As String) As Boolean
            If d.Length <> 9 OrElse Not "ABCDEFGHJNPQRSUVW".Contains(d(0)) Then Return False
            Dim digitos = d.Substring(1, 7)
            If Not digitos.All(AddressOf Char.IsDigit) Then Return False
            Dim suma = 0
            For i = 0 To 6
                Dim n = AscW(digitos(i)) - 48
                If i Mod 2 = 0 Then
                    n *= 2
                    suma += n \ 10 + n Mod 10
                Else
                    suma += n
                End If
            Next
            Dim control = (10 - suma Mod 10) Mod 10
            Dim letra = "JABCDEFGHI"(control)
            Dim c = d(8)
            If "KPQSNW".Contains(d(0)) Then Return c = letra
            If "ABEH".Contains(d(0)) Then Return c = ChrW(48 + control)
            Return c = letra OrElse c = ChrW(48 + control)
        End Function
    End Class
End Namespace
