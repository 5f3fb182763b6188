' One line (plan line or crop group) of the agrarian report.
Public Class LinInformesAgrarios
    Public Property CodLinea As String
    Public Property GruLinea As String
    Public Property DesLinea As String
    Public Property Compania As String
    Public Property NumPolizas As Integer
    Public Property PrimaNetaCalculo As Double
    Public Property ComAgentes As Double
    Public Property ComAgentesPrev As Double
    Public Property TotComCob As Double
    Public Property TotComPrev As Double
    Public Property ComSeltefen As Double
    Public Property ComSeltefenPrev As Double
End Class
