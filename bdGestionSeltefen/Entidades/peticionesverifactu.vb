Partial Public Class peticionesverifactu
    <Key> Public Property idPeticion As Integer
    Public Property FechaHoraPeticion As Date
    ''' <summary>
    ''' Request and response are stored as byte arrays. FechaHoraRespuesta and Estado stay Nothing
    ''' until they are set.
    ''' </summary>
    Public Property Peticion As Byte()
    Public Property Respuesta As Byte()
    Public Property FechaHoraRespuesta As Date?
    Public Property Estado As Integer?
End Class
