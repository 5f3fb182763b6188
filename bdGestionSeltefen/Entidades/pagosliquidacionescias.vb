Partial Public Class pagosliquidacionescias
    <Key> Public Property idPago As Integer
    Public Property DescripcionRegularizacion As String
    Public Property FechaCreacion As Date
    Public Property FechaPago As Date?
    ''' <summary>
    ''' idAsiento, idCorreo and idFicheroSEPA are nullable. idCorreo has no navigation property; the
    ''' other two do.
    ''' </summary>
    Public Property idAsiento As Integer?
    ''' <summary>
    ''' idCia is required, so every payment belongs to one companias row.
    ''' </summary>
    Public Property idCia As Integer
    Public Property idCorreo As Integer?
    Public Property idFicheroSEPA As Integer?
    ''' <summary>
    ''' ImporteLiquidaciones and importeRecibido are Decimal, while ImportePago and
    ''' ImporteRegularizacion are Double, so arithmetic that mixes them needs explicit conversion.
    ''' </summary>
    Public Property ImporteLiquidaciones As Decimal
    Public Property ImportePago As Double
    Public Property ImporteRegularizacion As Double
    ''' <summary>
    ''' These three dates are nullable and independent of one another at the model level.
    ''' </summary>
    Public Property fechaCompensada As Date?
    Public Property fechaContabilizada As Date?
    Public Property fechaPreparada As Date?
    Public Property importeRecibido As Decimal
    <ForeignKey("idAsiento")> Public Overridable Property asientos As asientos
    <ForeignKey("idCia")> Public Overridable Property companias As companias
    <ForeignKey("idFicheroSEPA")> Public Overridable Property ficheros As ficheros
    ''' <summary>
    ''' This is the inverse side of liquidacionescompanias.pagosliquidacionescias and starts as an
    ''' empty set.
    ''' </summary>
    <InverseProperty("pagosliquidacionescias")> Public Overridable Property liquidacionescompanias As ICollection(Of liquidacionescompanias) = New HashSet(Of liquidacionescompanias)
End Class
