' Stand-in for AccesoWSZurichDocumentos.ServicioRecibos, the client of Zurich's receipts API. The address and key are
' the ones the program reads from its settings (enumeration CONF.0013); no call is made: no duplicate receipt is found.
Namespace AccesoWSZurichDocumentos
    Public Class ServicioRecibos
        Public Sub New(Url As String, Clave As String)
        End Sub

        Public Function ObtenerReciboDuplicadoAsync(receiptNumber As String, Configuracion As String) As Task(Of ObtenerReciboDuplicado.Respuesta)
            Return Task.FromException(Of ObtenerReciboDuplicado.Respuesta)(New InvalidOperationException($"El recibo {receiptNumber} no está disponible en el servicio de la compañía."))
        End Function
    End Class
End Namespace

Namespace AccesoWSZurichDocumentos.ObtenerReciboDuplicado
    Public Class Respuesta
        Public Property documentCode As String
        Public Property policyVersion As Integer
    End Class
End Namespace
