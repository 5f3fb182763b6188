Imports System.Xml.Serialization

Partial Public Class polizassg
    ''' <summary>
    ''' Primary key. recibos.idPoliza and the other child tables at the end point to it.
    ''' </summary>
    <Key> Public Property idPoliza As Integer
    Public Property AvisosEntidades As String
    Public Property BienesAsegurados As String
    ''' <summary>
    ''' NotMapped Tmp properties are never loaded from or saved to the database, so they live only
    ''' on the object in memory. NotMapped does not affect XmlSerializer, so they still appear in
    ''' XML output.
    ''' </summary>
    <NotMapped> Public Property CifTomadorTmp As String
    Public Property Coberturas As String
    <NotMapped> Public Property CodigoPoblacionTomadorTmp As String
    <NotMapped> Public Property CodigoPostalTomadorTmp As String
    Public Property DescripcionSuplemento As String
    <NotMapped> Public Property DomicilioTomadorTmp As String
    <NotMapped> Public Property EmailTomadorTmp As String
    Public Property FechaAceptacionPresupuesto As Date?
    Public Property FechaBaja As Date?
    <NotMapped> Public Property FechaCarnetTomadorTmp As Date?
    Public Property FechaDocumentosSuplementoRevisado As Date?
    ''' <summary>
    ''' FechaEfecto, FechaIncorporacionPropuesta, FechaModificacion and FechaVencimiento are
    ''' required. Every other date in the class is nullable.
    ''' </summary>
    Public Property FechaEfecto As Date
    Public Property FechaIncorporacionPropuesta As Date
    Public Property FechaMandato As Date?
    Public Property FechaModificacion As Date
    <NotMapped> Public Property FechaNacimientoTomadorTmp As Date?
    Public Property FechaReciboCompania As Date?
    Public Property FechaVencimiento As Date
    Public Property IBAN As String
    ''' <summary>
    ''' idAgente, idCompania and idRamo are required keys with navigations at the end. idRamoDGSCia
    ''' is required but has no navigation.
    ''' </summary>
    Public Property idAgente As Integer
    ''' <summary>
    ''' idCausaBaja is nullable and, unlike idTipoPago and idDuracion, has no navigation property.
    ''' </summary>
    Public Property idCausaBaja As Integer?
    Public Property idCompania As Integer
    Public Property idDuracion As Integer?
    Public Property idFicheroPresupuesto As Integer?
    Public Property idRamo As Integer
    Public Property idRamoDGSCia As Integer
    ''' <summary>
    ''' This is not nullable, so a new object holds 0 here rather than Nothing.
    ''' </summary>
    <NotMapped> Public Property idSexoTomadorTmp As Integer
    Public Property idSubAgente As Integer?
    Public Property idTipoCobro As Integer
    Public Property idTipoPago As Integer?
    Public Property Matricula As String
    Public Property NumeroBasePoliza As String
    ''' <summary>
    ''' NumeroDirectorio and NumeroSuplemento are required integers, while NumeroPolizaSuplemento is
    ''' a separate string column.
    ''' </summary>
    Public Property NumeroDirectorio As Integer
    Public Property NumeroPoliza As String
    Public Property NumeroPolizaSuplemento As String
    Public Property NumeroSuplemento As Integer
    <NotMapped> Public Property PoblacionTomadorTmp As String
    <NotMapped> Public Property ProvinciaTomadorTmp As String
    <NotMapped> Public Property RazonSocialTomadorTmp As String
    Public Property RechazoSuplemento As Boolean
    <NotMapped> Public Property TelefonoTomador1Tmp As String
    <NotMapped> Public Property TelefonoTomador2Tmp As String
    Public Property TieneSuplementoPosterior As Boolean
    Public Property TipoCobro As String
    <NotMapped> Public Property TomadorEsConductorHabitualTmp As Boolean
    <NotMapped> Public Property TomadorEsConductorOcasionalTmp As Boolean
    <NotMapped> Public Property TomadorEsPagadorTmp As Boolean
    <NotMapped> Public Property TomadorEsPropietarioTmp As Boolean
    Public Property cif As String
    ''' <summary>
    ''' These are the stored tomador columns, separate from the NotMapped Tmp ones above. Nothing in
    ''' this class copies values between the two groups.
    ''' </summary>
    Public Property NombreTomador As String
    Public Property SexoTomador As String
    Public Property TelefonoTomador As String
    Public Property tsSoloLectura As String
    ''' <summary>
    ''' XmlIgnore keeps every navigation and child collection out of XmlSerializer output. A
    ''' serialized policy therefore carries only its own scalar properties and does not follow
    ''' related entities.
    ''' </summary>
    <XmlIgnore> <ForeignKey("idAgente")> Public Overridable Property agentes As agentes
    <XmlIgnore> <ForeignKey("idCompania")> Public Overridable Property companias As companias
    ''' <summary>
    ''' enumeraciones2 and enumeraciones3 both target enumeraciones, through idTipoPago and
    ''' idDuracion respectively.
    ''' </summary>
    <XmlIgnore> <ForeignKey("idTipoPago")> Public Overridable Property enumeraciones2 As enumeraciones
    <XmlIgnore> <ForeignKey("idDuracion")> Public Overridable Property enumeraciones3 As enumeraciones
    <XmlIgnore> <ForeignKey("idFicheroPresupuesto")> Public Overridable Property ficheros As ficheros
    <XmlIgnore> <ForeignKey("idRamo")> Public Overridable Property ramos As ramos
    <XmlIgnore> <ForeignKey("idSubAgente")> Public Overridable Property subagentes As subagentes
    ''' <summary>
    ''' idUsuario is mapped and nullable, so the usuarios link is optional.
    ''' </summary>
    Public Property idUsuario As Integer?
    <XmlIgnore> <ForeignKey("idUsuario")> Public Overridable Property usuarios As usuarios
    ''' <summary>
    ''' InverseProperty pairs each of these collections with the polizassg navigation on the child.
    ''' They start empty.
    ''' </summary>
    <XmlIgnore> <InverseProperty("polizassg")> Public Overridable Property documentospolizassg As ICollection(Of documentospolizassg) = New HashSet(Of documentospolizassg)
    <XmlIgnore> <InverseProperty("polizassg")> Public Overridable Property entidadespolizas As ICollection(Of entidadespolizas) = New HashSet(Of entidadespolizas)
    <XmlIgnore> <InverseProperty("polizassg")> Public Overridable Property recibos As ICollection(Of recibos) = New HashSet(Of recibos)
    ''' <summary>
    ''' FechaEnvioCompania is mapped, nullable and not XmlIgnore, so it is saved and also appears in
    ''' the serialized policy.
    ''' </summary>
    Public Property FechaEnvioCompania As Date?
End Class
