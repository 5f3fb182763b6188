Partial Public Class seriesfacturas
    <Key> Public Property idSerieFactura As Integer
    Public Property Descripcion As String
    Public Property FechaBaja As Date?
    Public Property Serie As String
    ''' <summary>
    ''' ClaseFactura is a nullable plain integer with no navigation.
    ''' </summary>
    Public Property ClaseFactura As Integer?
    ''' <summary>
    ''' TipoVerifactu, idTipoTransmision and idCodigoError each point into enumeraciones, through
    ''' enumeraciones, enumeraciones1 and enumeraciones2 respectively.
    ''' </summary>
    Public Property TipoVerifactu As Integer?
    Public Property idTipoTransmision As Integer?
    Public Property idCodigoError As Integer?
    ''' <summary>
    ''' This is a self-reference: idSerieRectificativa links to another seriesfacturas row through
    ''' seriesfacturas2. Nothing means there is no such link.
    ''' </summary>
    Public Property idSerieRectificativa As Integer?
    <ForeignKey("TipoVerifactu")> Public Overridable Property enumeraciones As enumeraciones
    <ForeignKey("idTipoTransmision")> Public Overridable Property enumeraciones1 As enumeraciones
    <ForeignKey("idCodigoError")> Public Overridable Property enumeraciones2 As enumeraciones
    <ForeignKey("idSerieRectificativa")> Public Overridable Property seriesfacturas2 As seriesfacturas
End Class
