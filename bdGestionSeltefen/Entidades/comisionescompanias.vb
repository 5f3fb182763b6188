Partial Public Class comisionescompanias
    ''' <summary>
    ''' Primary key. idCompania is required and idRamo is optional, so ramos is Nothing for rows
    ''' without an idRamo.
    ''' </summary>
    <Key> Public Property idComisionCompania As Integer
    ''' <summary>
    ''' Both campaign dates are nullable, so a row may have an open start, an open end or neither.
    ''' </summary>
    Public Property FechaFinCampana As Date?
    Public Property FechaInicioCampana As Date?
    Public Property idCompania As Integer
    Public Property idRamo As Integer?
    Public Property PorcentajeComisionCartera As Double
    Public Property PorcentajeComisionEmision As Double
    Public Property PorcentajeComisionEmisionAgente As Decimal
    Public Property Comision As Decimal
    Public Property ejercicio As String
    <ForeignKey("idCompania")> Public Overridable Property companias As companias
    <ForeignKey("idRamo")> Public Overridable Property ramos As ramos
End Class
