' View vf_siniestrosextendidos: claims with policy, insurer and policyholder.
Partial Public Class vf_siniestrosextendidos
    <Key> Public Property idSiniestro As Integer
    Public Property idPoliza As Integer
    Public Property idUsuarioCreador As Integer
    Public Property NumeroPoliza As String
    Public Property Compania As String
    Public Property Ramo As String
    Public Property Tomador As String
    ' The fields the list's search reads (ucSiniestros): the policyholder's tax id, the other party's plate and the
    ' policy's reference, the insurer's code, the policy number and the supplement joined by "-".
    Public Property CIFTomador As String
    Public Property MatriculaContrario As String
    Public Property ReferenciaSeltefenHP As String
    Public Property Matricula As String
    Public Property ReferenciaCompania As String
    Public Property DescripcionSiniestro As String
    Public Property FechaAccidente As Date?
    Public Property FechaAlta As Date
    Public Property FechaCierre As Date?
    Public Property FechaProximoRecordatorio As Date?
End Class
