Partial Public Class liquidacionesviajes
    <Key> Public Property idLiquidacionesViajes As Integer
    Public Property ConCargoA As Integer
    Public Property FechaIntroduccion As Date
    Public Property FechaLlegada As Date
    Public Property FechaSalida As Date
    Public Property GastosKilometros As Decimal
    Public Property idUsuario As Integer
    ''' <summary>
    ''' idUsuario is required, so each row belongs to exactly one usuarios row.
    ''' </summary>
    <ForeignKey("idUsuario")> Public Overridable Property usuarios As usuarios
    Public Property ImporteDieta As Decimal
    Public Property OtrosGastos As Decimal
    Public Property TotalJustificado As Decimal
    ''' <summary>
    ''' No ForeignKey or InverseProperty is given, so Entity Framework pairs this set with destinos
    ''' by convention. The set starts empty.
    ''' </summary>
    Public Overridable Property destinos As ICollection(Of destinos) = New HashSet(Of destinos)
End Class
