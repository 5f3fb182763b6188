''' <summary>
''' Holds one record of statistics as read-write auto-properties with no logic, so every value is
''' exactly what the caller assigns. Most measures come as a Total plus PF and PJ variants, then
''' repeat as a parallel set marked NuevaProduccion or NP. Nothing here checks that PF and PJ add up
''' to the Total, or that paired percentages agree with each other or with the premium amounts.
''' </summary>
Public Class DatosEstDGS
    ''' <summary>
    ''' This array stays Nothing until assigned, so callers must check it before reading Length or
    ''' iterating; order and duplicates are not controlled here.
    ''' </summary>
    Public Property idsCias As Integer()
    Public Property Compañia As String
    Public Property CodigoDGS As String
    ''' <summary>
    ''' Integer counts default to 0, so an unset count cannot be told apart from a real zero.
    ''' </summary>
    Public Property NumeroEntidadesTotal As Integer
    ''' <summary>
    ''' Doubles default to 0.0 and accept negative or NaN values; no rounding or range is applied.
    ''' </summary>
    Public Property PrimasDevengadasTotal As Double
    Public Property PrimasDevengadasPF As Double
    Public Property PrimasDevengadasPJ As Double
    ''' <summary>
    ''' These percentages do not enforce a scale (0–1 or 0–100) and are not recomputed from
    ''' PrimasVida or PrimasNoVida.
    ''' </summary>
    Public Property PorcentajeVidaTotal As Double
    Public Property PorcentajeVidaPF As Double
    Public Property PorcentajeVidaPJ As Double
    Public Property PorcentajeNoVidaTotal As Double
    Public Property PorcentajeNoVidaPF As Double
    Public Property PorcentajeNoVidaPJ As Double
    Public Property RedPropiaTotal As Double
    Public Property RedPropiaPF As Double
    Public Property RedPropiaPJ As Double
    Public Property ColaboradoresExternosTotal As Double
    Public Property ColaboradoresExternosPF As Double
    Public Property ColaboradoresExternosPJ As Double
    Public Property OtrosCorredoresTotal As Double
    Public Property OtrosCorredoresPF As Double
    Public Property OtrosCorredoresPJ As Double
    Public Property CoberturaInmediataTotal As Double
    Public Property CoberturaInmediataPF As Double
    Public Property CoberturaInmediataPJ As Double
    Public Property SinCoberturaInmediataTotal As Double
    Public Property SinCoberturaInmediataPF As Double
    Public Property SinCoberturaInmediataPJ As Double
    ''' <summary>
    ''' This block mirrors the earlier one field for field, but its combined figures drop the Total
    ''' suffix; for example, PrimasDevengadasNuevaProduccion pairs with PrimasDevengadasTotal.
    ''' </summary>
    Public Property NumeroEntidadesNuevaProduccion As Integer
    Public Property PrimasDevengadasNuevaProduccion As Double
    Public Property PrimasDevengadasNuevaProduccionPF As Double
    Public Property PrimasDevengadasNuevaProduccionPJ As Double
    Public Property PorcentajeVidaNuevaProduccion As Double
    Public Property PorcentajeVidaNuevaProduccionPF As Double
    Public Property PorcentajeVidaNuevaProduccionPJ As Double
    Public Property PorcentajeNoVidaNuevaProduccion As Double
    Public Property PorcentajeNoVidaNuevaProduccionPF As Double
    Public Property PorcentajeNoVidaNuevaProduccionPJ As Double
    Public Property RedPropiaNuevaProduccion As Double
    Public Property RedPropiaNuevaProduccionPF As Double
    Public Property RedPropiaNuevaProduccionPJ As Double
    Public Property ColaboradoresExternosNuevaProduccion As Double
    Public Property ColaboradoresExternosNuevaProduccionPF As Double
    Public Property ColaboradoresExternosNuevaProduccionPJ As Double
    Public Property OtrosCorredoresNuevaProduccion As Double
    Public Property OtrosCorredoresNuevaProduccionPF As Double
    Public Property OtrosCorredoresNuevaProduccionPJ As Double
    Public Property CoberturaInmediataNuevaProduccion As Double
    Public Property CoberturaInmediataNuevaProduccionPF As Double
    Public Property CoberturaInmediataNuevaProduccionPJ As Double
    Public Property SinCoberturaInmediataNuevaProduccion As Double
    Public Property SinCoberturaInmediataNuevaProduccionPF As Double
    Public Property SinCoberturaInmediataNuevaProduccionPJ As Double
#Region "Entidades Vigentes"
    ''' <summary>
    ''' The NP policy counts exist only as PF and PJ, so a caller needing the combined NP count must
    ''' add them.
    ''' </summary>
    Public Property NumeroPolizas As Integer
    Public Property NumeroPolizasPF As Integer
    Public Property NumeroPolizasPJ As Integer
    Public Property NumeroPolizasNPPF As Integer
    Public Property NumeroPolizasNPPJ As Integer
#End Region
    ''' <summary>
    ''' Defaults to Nothing, not an empty string.
    ''' </summary>
    Public Property ComunidadAutonoma As String
    ''' <summary>
    ''' Company and agent commissions follow the same Total/PF/PJ and NP pattern and are kept
    ''' independent of the premium figures.
    ''' </summary>
    Public Property ComisionesCompañiaTotal As Double
    Public Property ComisionesCompañiaPF As Double
    Public Property ComisionesCompañiaPJ As Double
    Public Property ComisionesAgenteTotal As Double
    Public Property ComisionesAgentePF As Double
    Public Property ComisionesAgentePJ As Double
    Public Property ComisionesCompañiaNPTotal As Double
    Public Property ComisionesCompañiaNPPF As Double
    Public Property ComisionesCompañiaNPPJ As Double
    Public Property ComisionesAgenteNPTotal As Double
    Public Property ComisionesAgenteNPPF As Double
    Public Property ComisionesAgenteNPPJ As Double
    ''' <summary>
    ''' PrimasVida and PrimasNoVida carry no Total suffix for their combined figure.
    ''' </summary>
    Public Property PrimasVida As Double
    Public Property PrimasVidaPF As Double
    Public Property PrimasVidaPJ As Double
    Public Property PrimasNoVida As Double
    Public Property PrimasNoVidaPF As Double
    Public Property PrimasNoVidaPJ As Double
End Class
