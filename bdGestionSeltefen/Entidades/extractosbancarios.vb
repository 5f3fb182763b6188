Partial Public Class extractosbancarios
    <Key> Public Property idExtracto As Integer
    Public Property FechaFinal As Date
    Public Property FechaInicial As Date
    Public Property FechaLectura As Date
    Public Property idCaja As Integer
    Public Property idUsuario As Integer
    ''' <summary>
    ''' SaldoAnterior is Double, and all three dates are required.
    ''' </summary>
    Public Property SaldoAnterior As Double
    <ForeignKey("idCaja")> Public Overridable Property cajas As cajas
    ''' <summary>
    ''' Paired with movimientosbancarios.extractosbancarios; it starts empty for a new statement.
    ''' </summary>
    <InverseProperty("extractosbancarios")> Public Overridable Property movimientosbancarios As ICollection(Of movimientosbancarios) = New HashSet(Of movimientosbancarios)
End Class
