' Stand-in for tsl5.crypt: SHA-1 hashes of passwords and of document contents.
Imports System.Text

Namespace tsl5.crypt
    Public Module FuncionesCrypt
        ' 40 lowercase hex digits, the form MySQL's SHA1() gives, so stored hashes can also be set on the server.
        Public Function SHA1(texto As String) As String
            Return SHA1(Encoding.UTF8.GetBytes(If(texto, "")))
        End Function

        Public Function SHA1(datos As Byte()) As String
            Using h = System.Security.Cryptography.SHA1.Create()
                Dim sb As New StringBuilder(40)
                For Each b In h.ComputeHash(If(datos, New Byte() {}))
                    sb.Append(b.ToString("x2"))
                Next
                Return sb.ToString()
            End Using
        End Function
    End Module
End Namespace
