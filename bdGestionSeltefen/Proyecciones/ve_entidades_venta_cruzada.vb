' Row of the cross-selling campaign (filled by ucVentaCruzada; also the mail-merge source of its template).
Public Class ve_entidades_venta_cruzada
    Public Property idEntidad As Integer
    Public Property idAgente As Integer
    ''' <summary>
    ''' idAgente and idSubagente are plain Integers, so an unset value reads as 0, never Nothing.
    ''' </summary>
    Public Property idSubagente As Integer
    Public Property RazonSocial As String
    Public Property CIF As String
    Public Property Email As String
    Public Property Telefono1 As String
    Public Property Telefono2 As String
    Public Property TelefonoMovilValido As String
    ''' <summary>
    ''' FechaNacimientoTomador is not nullable, so an unset date reads as Date.MinValue. Compañías
    ''' holds a single string rather than a list, and TelefonoMovilValido is kept apart from
    ''' Telefono1 and Telefono2.
    ''' </summary>
    Public Property FechaNacimientoTomador As Date
    Public Property Compañías As String
    Public Property NumeroPolizas As Integer
    Public Property NumeroCorreosVentaCruzada As Integer
    Public Property Agente As String
    Public Property EmailAgente As String
    Public Property TlfAgente As String
    Public Property SubAgente As String
    Public Property EmailSubAgente As String
    Public Property TlfSubAgente As String
End Class
