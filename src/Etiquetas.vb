' One address label of the ETI8X3 template (ucPolizasSG).
Public Class Etiquetas
    Public Property Campo1 As String
    Public Property Campo2 As String
    Public Property Campo3 As String
    Public Property Campo4 As String
End Class
