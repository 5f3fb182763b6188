' View vf_polagrextendidas: agrarian policies with agent, insurer, plan line, policyholder, insured and the commissions
' received so far (historicocomisiones) against those expected.
Partial Public Class vf_polagrextendidas
    <Key> Public Property idPolizaAgrario As Integer
    Public Property idAgente As Integer
    ''' <summary>
    ''' idSubagente is a plain Integer here, unlike the nullable idSubAgente of
    ''' vf_polizasextendidas, so it can never be Nothing.
    ''' </summary>
    Public Property idSubagente As Integer
    Public Property idCia As Integer?
    Public Property idPlanLinea As Integer?
    Public Property poliza As String
    Public Property referenciaHP As String
    Public Property CodigoAgente As String
    Public Property Agente As String
    Public Property Compania As String
    Public Property PlanLinea As String
    Public Property PlanLineaDescripcion As String
    Public Property Grupo As String
    Public Property Colectivo As String
    Public Property directorio As String
    Public Property Asegurado As String
    Public Property CIFAsegurado As String
    Public Property Tomador As String
    Public Property CIFTomador As String
    ''' <summary>
    ''' fechaPoliza, fechaPropuesta and the accounting year and quarter are nullable, so filters by
    ''' period must skip Nothing.
    ''' </summary>
    Public Property fechaPoliza As Date?
    Public Property fechaPropuesta As Date?
    Public Property anoContable As Integer?
    Public Property trimestreContable As Integer?
    ''' <summary>
    ''' Every amount is Double?. In Visual Basic, adding Nothing to a value gives Nothing, while
    ''' LINQ Sum skips Nothing, so a total added by hand and one built with Sum can differ.
    ''' </summary>
    Public Property primaComercial As Double?
    Public Property primaComercialNeta As Double?
    Public Property bonificacionRecargo As Double?
    Public Property recargoPrima As Double?
    Public Property recargoFLCCS As Double?
    Public Property subvencionENESA As Double?
    Public Property subvencionCCAA As Double?
    Public Property aCargoTomador As Double?
    Public Property porcentajeAplicado As Double?
    ''' <summary>
    ''' Received amounts and the expected (previstas) ones sit side by side with their totals;
    ''' totalComisiones, totalPrevistas and diferencia are loaded with the row and are not computed
    ''' in this class.
    ''' </summary>
    Public Property comisionesComisionAgente As Double?
    Public Property comisionesIncentivoAgente As Double?
    Public Property previstasComisionAgente As Double?
    Public Property previstasIncentivoAgente As Double?
    Public Property totalComisiones As Double?
    Public Property totalPrevistas As Double?
    Public Property diferencia As Double?
End Class
