Partial Public Class cuentas
    ''' <summary>
    ''' Primary key. Each account belongs to one year through the required idEjercicio, and
    ''' ejercicioscontables holds the matching cuentas collection.
    ''' </summary>
    <Key> Public Property idCuenta As Integer
    Public Property Denominacion As String
    Public Property EsCuentaFinal As Boolean
    Public Property idEjercicio As Integer
    Public Property idEmpresaAmortizacion As Integer?
    Public Property Mote As String
    Public Property NumeroCuenta As String
    Public Property Observaciones As String
    Public Property Tipo As String
    ''' <summary>
    ''' There are twelve monthly budget figures, one Decimal per month, declared in alphabetical
    ''' rather than calendar order.
    ''' </summary>
    Public Property PresupuestoAbril As Decimal
    Public Property PresupuestoAgosto As Decimal
    Public Property PresupuestoDiciembre As Decimal
    Public Property PresupuestoEnero As Decimal
    Public Property PresupuestoFebrero As Decimal
    Public Property PresupuestoJulio As Decimal
    Public Property PresupuestoJunio As Decimal
    Public Property PresupuestoMarzo As Decimal
    Public Property PresupuestoMayo As Decimal
    Public Property PresupuestoNoviembre As Decimal
    Public Property PresupuestoOctubre As Decimal
    Public Property PresupuestoSeptiembre As Decimal
    <ForeignKey("idEjercicio")> Public Overridable Property ejercicioscontables As ejercicioscontables
    ''' <summary>
    ''' Paired with the cuentas navigation on apuntes. It starts as an empty HashSet, so a new
    ''' account needs no Nothing check.
    ''' </summary>
    <InverseProperty("cuentas")> Public Overridable Property apuntes As ICollection(Of apuntes) = New HashSet(Of apuntes)
End Class
