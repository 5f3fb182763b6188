' Stand-in for AccesoWSZurichDocumentos.ServicioDocumentos, the client of Zurich's policy documents API. The address
' and key are the ones the program reads from its settings (enumeration CONF.0013); no call is made: a policy has no
' documents, and a document asked for by code is not found.
Namespace AccesoWSZurichDocumentos
    Public Class ServicioDocumentos
        Public Sub New(Url As String, Clave As String)
        End Sub

        Public Function ObtenerDocumentosAsync(policyNumber As String, policyVersion As Integer) As Task(Of ObtenerDocumentos.Respuesta)
            Return Task.FromResult(New ObtenerDocumentos.Respuesta With {.policyVersion = policyVersion})
        End Function

        Public Function DescargarDocumentoAsync(documentId As String, documentCode As String, firmado As Boolean, policyNumber As String, policyVersion As Integer) As Task(Of DescargarDocumento.Respuesta)
            Return Task.FromException(Of DescargarDocumento.Respuesta)(New InvalidOperationException($"El documento {documentCode} de la póliza {policyNumber} no está disponible en el servicio de la compañía."))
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
