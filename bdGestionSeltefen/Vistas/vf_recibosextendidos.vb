' View vf_recibosextendidos (Sql/vistas.sql): one row per receipt with its policy, policyholder, insurer, branch,
' agent and settlement dates. Read-only; the rows of ObtieneRecibosPendientesLiquidacionAgentes that stand for a
' commission return are copies marked with EsRetornoComision_TMP.
Partial Public Class vf_recibosextendidos
    <Key> Public Property idRecibo As Integer
    Public Property idPoliza As Integer
    ''' <summary>
    ''' Most ids are nullable here, unlike in vf_polizasextendidas, so a receipt row may lack an
    ''' agent, insurer or branch; only idPoliza and idTipo among the ids are never Nothing.
    ''' </summary>
    Public Property idAgente As Integer?
    Public Property idSubAgente_Especial As Integer?
    Public Property idCompania As Integer?
    Public Property idRamo As Integer?
    Public Property idCausaBaja As Integer?
    Public Property idSituacion As Integer?
    Public Property idTipo As Integer
    Public Property idTipoPago As Integer?
    Public Property idRemesa As Integer?
    Public Property idAsientoDevueltoBanco As Integer?
    Public Property idProvincia As String
    Public Property CodigoRecibo As String
    Public Property NumeroRecibo As String
    Public Property TipoRecibo As String
    Public Property NumeroPoliza As String
    Public Property CiaNumeroPoliza As String
    Public Property BienesAsegurados As String
    Public Property Matricula As String
    Public Property CodigoCia As String
    Public Property Compania As String
    Public Property Ramo As String
    Public Property CodigoAgente As String
    Public Property Agente As String
    Public Property SubAgente As String
    Public Property Oficina As String
    Public Property ProvinciaAgente As String
    Public Property Tomador As String
    Public Property CIFTomador As String
    Public Property EmailTomador As String
    Public Property Telefono1Tomador As String
    Public Property Telefono2Tomador As String
    Public Property TelefonoMovilValido As String
    Public Property CausaBaja As String
    Public Property TipoPago As String
    Public Property IBAN As String
    ''' <summary>
    ''' IBANCorrecto and IBANoTipoPago are loaded with the row; nothing in this class validates the
    ''' IBAN.
    ''' </summary>
    Public Property IBANCorrecto As Boolean
    Public Property IBANoTipoPago As String
    Public Property FechaEfecto As Date
    Public Property FechaVencimiento As Date
    Public Property FechaBaja As Date?
    Public Property FechaPago As Date?
    Public Property FechaFacturacion As Date?
    Public Property FechaDevolucionBanco As Date?
    Public Property FechaAsientoDevueltoBanco As Date?
    Public Property FechaImpresionTalon As Date?
    Public Property FechaRecepcionCia As Date?
    Public Property FechaMandato As Date?
    Public Property FechaLiquidacionAgente As Date?
    Public Property FechaLiquidacionCia As Date?
    Public Property TotalRecibo As Double?
    Public Property PrimaNeta As Double?
    ''' <summary>
    ''' PrimaNetaBonificada, LiquidoCia and ImporteALiquidarAgente are plain Double while the other
    ''' amounts are nullable, so those three always hold a number.
    ''' </summary>
    Public Property PrimaNetaBonificada As Double
    Public Property TotalComision As Double?
    Public Property ComisionReciboPrimaNeta As Double?
    Public Property SeltefenComisionConsorcio As Double?
    Public Property SeltefenRecargoExterno As Double?
    Public Property SeltefenComisionTotal As Double?
    Public Property PorcentajeComisionAgente As Double?
    Public Property ComisionAgente As Double?
    Public Property LiquidoCia As Double
    Public Property ImporteALiquidarAgente As Double
    Public Property TipoLiquidacionAgente As String
    Public Property Observaciones As String
    ''' <summary>
    ''' Both _TMP fields are NotMapped. They are False and 0 on rows read from the view and are set
    ''' only in memory.
    ''' </summary>
    <NotMapped> Public Property EsRetornoComision_TMP As Boolean
    <NotMapped> Public Property idRegularizacion_TMP As Integer

    ''' <summary>
    ''' Makes a shallow copy through MemberwiseClone. The properties shown are value types,
    ''' nullables or immutable strings, so the copy can be changed, for example marked with
    ''' EsRetornoComision_TMP, without touching the original row. Friend keeps the method inside
    ''' this assembly.
    ''' </summary>
    Friend Function Copia() As vf_recibosextendidos
        Return CType(MemberwiseClone(), vf_recibosextendidos)
    End Function

    ''' <summary>
    ''' Renames the policyholder columns, for example CIFTomador to CIF and Telefono1Tomador to
    ''' Telefono1, and copies the policy, insurer, agent and receipt fields; one receipt row gives
    ''' one listing row.
    ''' </summary>
    Public Function AListadoAsegurados() As ListadoAsegurados
        Return New ListadoAsegurados With {.Tomador = Tomador, .CIF = CIFTomador, .Telefono1 = Telefono1Tomador, .Telefono2 = Telefono2Tomador,
            .Email = EmailTomador, .NumeroPoliza = NumeroPoliza, .Compania = Compania, .Ramo = Ramo, .BienesAsegurados = BienesAsegurados,
            .Matricula = Matricula, .Agente = Agente, .SubAgente = SubAgente, .CodigoRecibo = CodigoRecibo, .FechaEfecto = FechaEfecto}
    End Function
End Class
