Partial Public Class estadossiniestros_eiac
    <Key> Public Property idEstadoSiniestroEIAC As Integer
    ''' <summary>
    ''' idSiniestroEIAC is a plain Integer with the same name and type as the key of
    ''' expedientessiniestros_eiac.
    ''' </summary>
    Public Property idSiniestroEIAC As Integer
    Public Property Estado As String
End Class
