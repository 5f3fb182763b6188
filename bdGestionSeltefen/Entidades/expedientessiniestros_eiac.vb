Partial Public Class expedientessiniestros_eiac
    ''' <summary>
    ''' Primary key; it is the value estadossiniestros_eiac holds in idSiniestroEIAC.
    ''' </summary>
    <Key> Public Property idSiniestroEIAC As Integer
    Public Property FechaInicio As Date
    Public Property Descripcion As String
    Public Property NumeroExpediente As String
End Class
