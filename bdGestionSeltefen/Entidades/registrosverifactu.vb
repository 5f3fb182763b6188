Partial Public Class registrosverifactu
    <Key> Public Property idRegistro As Integer
    ''' <summary>
    ''' Aplicacion is stored as AplicacionEnum, while idAplicacion beside it is a plain integer.
    ''' </summary>
    Public Property Aplicacion As AplicacionEnum
    Public Property Estado As Integer
    Public Property idAplicacion As Integer
    ''' <summary>
    ''' idRegistroCorreccion is a nullable plain integer with no navigation.
    ''' </summary>
    Public Property idRegistroCorreccion As Integer?
    Public Property TipoFactura As Integer
    ''' <summary>
    ''' This is nullable, so a record may have no linked peticionesverifactu row.
    ''' </summary>
    Public Property idRespuestaVerifactu As Integer?
    <ForeignKey("idRespuestaVerifactu")> Public Overridable Property peticionesverifactu As peticionesverifactu
End Class
