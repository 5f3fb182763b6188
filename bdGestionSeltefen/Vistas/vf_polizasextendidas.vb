' View vf_polizasextendidas: one row per policy (and supplement) with policyholder, insurer, branch, agent and the
' count of requested documents still to upload or to check.
Partial Public Class vf_polizasextendidas
    ''' <summary>
    ''' Because the view gives a row per supplement, each supplement has its own idPoliza as the
    ''' key.
    ''' </summary>
    <Key> Public Property idPoliza As Integer
    Public Property idAgente As Integer
    Public Property idSubAgente As Integer?
    ''' <summary>
    ''' idAgente, idCompania, idRamo and idTipoCobro are non-nullable while idSubAgente, idCausaBaja
    ''' and the other ids are nullable, so every row has an agent, insurer, branch and collection
    ''' type.
    ''' </summary>
    Public Property idCompania As Integer
    Public Property idRamo As Integer
    Public Property idCausaBaja As Integer?
    Public Property idDuracion As Integer?
    Public Property idTipoCobro As Integer
    Public Property idTipoPago As Integer?
    Public Property idSituacion As Integer?
    Public Property idFicheroPresupuesto As Integer?
    Public Property idMultitarificador As Integer?
    Public Property idOrigenPresupuesto As Integer?
    Public Property NumeroPoliza As String
    ''' <summary>
    ''' The supplement number is held both as an Integer and as text; they are independent
    ''' properties, so changing one in memory leaves the other as it was loaded.
    ''' </summary>
    Public Property NumeroSuplemento As Integer
    Public Property NumeroSuplemento_String As String
    Public Property CiaNumeroPoliza As String
    Public Property ReferenciaSeltefen As String
    Public Property NumeroDirectorio As Integer
    Public Property CodigoCia As String
    Public Property Compania As String
    Public Property Ramo As String
    Public Property FamiliaRamo As String
    Public Property CodigoAgente As String
    Public Property Agente As String
    Public Property CodigoSubAgente As String
    Public Property SubAgente As String
    Public Property Tomador As String
    Public Property CIFTomador As String
    Public Property EmailTomador As String
    Public Property Telefono1Tomador As String
    Public Property Telefono2Tomador As String
    Public Property TelefonoMovilValido As String
    Public Property DireccionTomador As String
    Public Property CodigoPostalTomador As String
    Public Property PoblacionTomador As String
    Public Property ProvinciaTomador As String
    Public Property FechaNacimientoTomador As Date?
    ''' <summary>
    ''' EdadTomador is loaded with the row and is not recomputed from FechaNacimientoTomador here.
    ''' </summary>
    Public Property EdadTomador As Integer?
    Public Property BienesAsegurados As String
    Public Property Matricula As String
    Public Property Coberturas As String
    Public Property Garantias As String
    Public Property DescripcionSuplemento As String
    Public Property Observaciones As String
    Public Property CausaBaja As String
    Public Property TipoPago As String
    Public Property IBAN As String
    Public Property RechazoSuplemento As Boolean
    Public Property PlazoRetornoComision As Integer?
    ''' <summary>
    ''' Of these dates, FechaAlta, FechaEfecto, FechaVencimiento and FechaIncorporacionPropuesta are
    ''' plain Date and always hold a value; the other four are nullable.
    ''' </summary>
    Public Property FechaAlta As Date
    Public Property FechaEfecto As Date
    Public Property FechaVencimiento As Date
    Public Property FechaBaja As Date?
    Public Property FechaIncorporacionPropuesta As Date
    Public Property FechaAceptacionPresupuesto As Date?
    Public Property FechaDocumentosSuplementoRevisado As Date?
    Public Property FechaMandato As Date?
    ''' <summary>
    ''' The document counters are read with the row and are not updated when documents change in
    ''' vf_documentospolizassgextendidas; the row must be reloaded to see new counts.
    ''' </summary>
    Public Property DocumentosPendientesSubir As Long
    Public Property DocumentosPendientesComprobar As Long
    ''' <summary>
    ''' The _TMP properties are NotMapped: they are never read from or written to the database,
    ''' start as 0 and Nothing on each loaded row, and let a screen carry extra per-row values that
    ''' are lost on reload.
    ''' </summary>
    <NotMapped> Public Property LibreDoble_TMP_1 As Double
    <NotMapped> Public Property LibreAlfabetico_TMP_1 As String
    <NotMapped> Public Property LibreAlfabetico_TMP_2 As String
    <NotMapped> Public Property LibreAlfabetico_TMP_3 As String
    <NotMapped> Public Property LibreAlfabetico_TMP_4 As String
    <NotMapped> Public Property LibreAlfabetico_TMP_5 As String
    <NotMapped> Public Property LibreAlfabetico_TMP_6 As String
    <NotMapped> Public Property LibreAlfabetico_TMP_7 As String
    <NotMapped> Public Property LibreAlfabetico_TMP_8 As String
    <NotMapped> Public Property LibreAlfabetico_TMP_9 As String
    <NotMapped> Public Property LibreAlfabetico_TMP_10 As String
    <NotMapped> Public Property LibreAlfabetico_TMP_11 As String
    <NotMapped> Public Property LibreAlfabetico_TMP_12 As String
    <NotMapped> Public Property LibreAlfabetico_TMP_13 As String
    <NotMapped> Public Property LibreAlfabetico_TMP_14 As String
    <NotMapped> Public Property LibreAlfabetico_TMP_15 As String
    <NotMapped> Public Property LibreAlfabetico_TMP_16 As String
    <NotMapped> Public Property LibreAlfabetico_TMP_17 As String
    <NotMapped> Public Property LibreAlfabetico_TMP_18 As String
    <NotMapped> Public Property LibreAlfabetico_TMP_19 As String
    <NotMapped> Public Property LibreAlfabetico_TMP_20 As String

    ''' <summary>
    ''' Copies twelve columns, which are every property of ListadoReducido; ids, contact data,
    ''' document counters and _TMP fields are left out, so the listing carries no policyholder
    ''' phones or email.
    ''' </summary>
    Public Function AListadoReducido() As ListadoReducido
        Return New ListadoReducido With {.NumeroPoliza = NumeroPoliza, .NumeroSuplemento = NumeroSuplemento, .Compania = Compania, .Ramo = Ramo,
            .Tomador = Tomador, .CIFTomador = CIFTomador, .Matricula = Matricula, .Agente = Agente, .SubAgente = SubAgente,
            .FechaEfecto = FechaEfecto, .FechaBaja = FechaBaja, .CausaBaja = CausaBaja}
    End Function
End Class
