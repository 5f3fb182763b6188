' One changed field of a supplement (DifPolSup).
Public Class Modificacion
    Public Property Concepto As String
    Public Property ValorNuevo As String
End Class
