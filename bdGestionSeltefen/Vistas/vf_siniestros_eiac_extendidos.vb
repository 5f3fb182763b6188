' View vf_siniestros_eiac_extendidos: claim files received from insurers (EIAC) with the policy and the claim they match.
Partial Public Class vf_siniestros_eiac_extendidos
    <Key> Public Property idSiniestroEIAC As Integer
    Public Property idSiniestro As Integer?
    Public Property idPoliza As Integer?
    Public Property NumeroPoliza As String
    Public Property numeroreferencia As String
    Public Property descripcionActividad As String
    Public Property observaciones As String
    Public Property FechaDeclaracion As Date
    Public Property FechaInicio As Date?
End Class
