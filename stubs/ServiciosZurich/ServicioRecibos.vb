' Stand-in for AccesoWSZurichDocumentos.ServicioRecibos, the client of Zurich's receipts API. The address the program
' reads from its settings (enumeration CONF.0013, ValorAlfabetico1) is the documents folder of ServicioDocumentos: a
' receipt's duplicate is the file named by the receipt number (any extension) in its policy's subfolder, returned by
' its file name as its code, which ServicioDocumentos then hands over.
Namespace AccesoWSZurichDocumentos
    Public Class ServicioRecibos
        Private ReadOnly Carpeta As String

        Public Sub New(Url As String, Clave As String)
            Carpeta = Url
        End Sub

        Public Function ObtenerReciboDuplicadoAsync(receiptNumber As String, Configuracion As String) As Task(Of ObtenerReciboDuplicado.Respuesta)
            Dim f = If(String.IsNullOrEmpty(receiptNumber) OrElse Not IO.Directory.Exists(If(Carpeta, "")), Nothing,
                       IO.Directory.GetDirectories(Carpeta).SelectMany(Function(d) IO.Directory.GetFiles(d, receiptNumber & ".*")).FirstOrDefault)
            If f Is Nothing Then Return Task.FromException(Of ObtenerReciboDuplicado.Respuesta)(New InvalidOperationException($"El recibo {receiptNumber} no está disponible en el servicio de la compañía."))
            Return Task.FromResult(New ObtenerReciboDuplicado.Respuesta With {.documentCode = IO.Path.GetFileName(f)})
        End Function
    End Class
End Namespace

Namespace AccesoWSZurichDocumentos.ObtenerReciboDuplicado
    Public Class Respuesta
        Public Property documentCode As String
        Public Property policyVersion As Integer
    End Class
End Namespace
