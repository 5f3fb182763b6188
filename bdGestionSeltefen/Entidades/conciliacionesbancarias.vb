Partial Public Class conciliacionesbancarias
    ''' <summary>
    ''' Primary key. FechaInicio is nullable and FechaFin required, so a reconciliation may have no
    ''' start date.
    ''' </summary>
    <Key> Public Property idconciliacion As Integer
    Public Property FechaConciliacion As Date
    Public Property FechaFin As Date
    Public Property FechaInicio As Date?
    Public Property idCaja As Integer
    Public Property TotalApuntes As Decimal
    Public Property TotalMovimientosBancarios As Decimal
    ''' <summary>
    ''' Año and Mes are strings, so ordering by them is textual: "10" sorts before "9".
    ''' </summary>
    Public Property Año As String
    Public Property Mes As String
End Class
