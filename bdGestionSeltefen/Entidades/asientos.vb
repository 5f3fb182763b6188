Partial Public Class asientos
    <Key> Public Property idAsiento As Integer
    ''' <summary>
    ''' Not mapped, so it lives only in memory.
    ''' </summary>
    <NotMapped> Public Property EjercicioTmp As String
    Public Property Fecha As Date
    Public Property FechaIntroduccion As Date
    Public Property idAsientoModelo As Integer
    Public Property idEjercicio As Integer
    Public Property idUsuario As Integer
    Public Property Importe As Decimal
    ''' <summary>
    ''' Optional, unlike the entry's other numeric fields.
    ''' </summary>
    Public Property NumeroAsiento As Integer?
    Public Property Punteado As Boolean
    Public Property Tipo As Integer
    <ForeignKey("idEjercicio")> Public Overridable Property ejercicioscontables As ejercicioscontables
    <ForeignKey("idUsuario")> Public Overridable Property usuarios As usuarios
    ''' <summary>
    ''' InverseProperty pairs this collection with apuntes.asientos, the link that apuntes.idAsiento
    ''' keys.
    ''' </summary>
    <InverseProperty("asientos")> Public Overridable Property apuntes As ICollection(Of apuntes) = New HashSet(Of apuntes)
End Class
