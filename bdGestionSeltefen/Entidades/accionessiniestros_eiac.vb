Partial Public Class accionessiniestros_eiac
    <Key> Public Property idAccionEIAC As Integer
    ''' <summary>
    ''' A plain id with no navigation property, so the action is tied to its claim by value only.
    ''' </summary>
    Public Property idSiniestroEIAC As Integer
    Public Property FechaAccion As Date
    Public Property Accion As String
    Public Property Adjunto As Boolean
    Public Property CifEmpresaSeguimiento As String
    Public Property CodigoPersonaSeguimiento As String
    Public Property Confirmacion As Boolean
    Public Property Descripcion As String
    Public Property EmpresaSeguimiento As String
    ''' <summary>
    ''' Both reminder dates and idTarea may be Nothing, while FechaAccion is always required.
    ''' </summary>
    Public Property FechaRecordatorio As Date?
    Public Property FechaRecordatorioOculto As Date?
    Public Property idTarea As Integer?
    Public Property Oficina As Boolean
    Public Property PersonaEIAC As String
    Public Property PersonaSeguimiento As String
End Class
