' Stand-in for AccesoWSZurichDocumentos.ServicioDocumentos, the client of Zurich's policy documents API. The address
' the program reads from its settings (enumeration CONF.0013, ValorAlfabetico1) is a folder on this machine with one
' subfolder per policy number (as sent, padded to 14 digits, or without the leading zeros): a policy's documents are
' the files there, each returned by its file name as its code, with the name without extension as its description.
Namespace AccesoWSZurichDocumentos
    Public Class ServicioDocumentos
        Private ReadOnly Carpeta As String

        Public Sub New(Url As String, Clave As String)
            Carpeta = Url
        End Sub

        Friend Shared Function CarpetaPoliza(Carpeta As String, policyNumber As String) As String
            Dim d = IO.Path.Combine(If(Carpeta, ""), policyNumber)
            If Not IO.Directory.Exists(d) Then d = IO.Path.Combine(If(Carpeta, ""), policyNumber.TrimStart("0"c))
            Return d
        End Function

        Public Function ObtenerDocumentosAsync(policyNumber As String, policyVersion As Integer) As Task(Of ObtenerDocumentos.Respuesta)
            Dim d = CarpetaPoliza(Carpeta, policyNumber)
            Dim ficheros = If(IO.Directory.Exists(d), IO.Directory.GetFiles(d).OrderBy(Function(f) f).ToArray, New String() {})
            Return Task.FromResult(New ObtenerDocumentos.Respuesta With {.policyVersion = policyVersion,
                .Document = ficheros.Select(Function(f) New ObtenerDocumentos.Document With {.documentCode = IO.Path.GetFileName(f), .documentTypeDesc = IO.Path.GetFileNameWithoutExtension(f)}).ToArray})
        End Function

        Public Function DescargarDocumentoAsync(documentId As String, documentCode As String, firmado As Boolean, policyNumber As String, policyVersion As Integer) As Task(Of DescargarDocumento.Respuesta)
            Dim f = IO.Path.Combine(CarpetaPoliza(Carpeta, policyNumber), If(documentCode, ""))
            If String.IsNullOrEmpty(documentCode) OrElse Not IO.File.Exists(f) Then
                Return Task.FromException(Of DescargarDocumento.Respuesta)(New InvalidOperationException($"El documento {documentCode} de la póliza {policyNumber} no está disponible en el servicio de la compañía."))
            End If
            Return Task.FromResult(New DescargarDocumento.Respuesta With {.documentFileContent = New DescargarDocumento.FileContent With {.data = IO.File.ReadAllBytes(f)}})
        End Function
    End Class
End Namespace

Namespace AccesoWSZurichDocumentos.ObtenerDocumentos
    Public Class Respuesta
        Public Property policyVersion As Integer
        Public Property Document As Document() = {}
    End Class

    Public Class Document
        Public Property documentCode As String
        Public Property documentTypeDesc As String
        Public Property typeCode As String
    End Class
End Namespace

Namespace AccesoWSZurichDocumentos.DescargarDocumento
    Public Class Respuesta
        Public Property documentFileContent As FileContent
    End Class

    Public Class FileContent
        Public Property data As Byte()
    End Class
End Namespace
