Partial Public Class asientosmodelos
    <Key> Public Property idAsientoModelo As Integer
    Public Property Descripcion As String
    Public Property FechaIntroduccion As Date
    Public Property Codigo As String
    Public Property Importe As Decimal
    ''' <summary>
    ''' Optional creator; usuarios is Nothing when it is unset.
    ''' </summary>
    Public Property idUsuario As Integer?
    <ForeignKey("idUsuario")> Public Overridable Property usuarios As usuarios
    ''' <summary>
    ''' Paired through InverseProperty with apuntesmodelo.asientosmodelos, which idAsientoModelo
    ''' keys.
    ''' </summary>
    <InverseProperty("asientosmodelos")> Public Overridable Property apuntesmodelo As ICollection(Of apuntesmodelo) = New HashSet(Of apuntesmodelo)
End Class
