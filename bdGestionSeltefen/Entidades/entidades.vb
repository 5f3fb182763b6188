Imports System.Xml.Serialization

Partial Public Class entidades
    ''' <summary>
    ''' Primary key, referenced by entidadespolizas, entidadesrelacionadas, facturas and
    ''' facturasrecibidas through their own keys.
    ''' </summary>
    <Key> Public Property idEntidad As Integer
    Public Property Apellidos As String
    Public Property Avisos As String
    Public Property CIF As String
    ''' <summary>
    ''' These fields are Friend, so code in the same assembly can tell a value the screen set from
    ''' the fallback to the principal address that the properties below return.
    ''' </summary>
    Friend _CodigoPoblacionTmp As String, _CodigoPostalTmp As String
    ' The town and postcode its screen edits: those of its address until others are set; the save takes them there
    ' (gestionseltefenEntities.Direcciones.vb).
    <NotMapped> Public Property CodigoPoblacionTmp As String
        Get
            ' The fallback is the principal address direcciones1, not the direcciones collection.
            ' An empty string set here still hides the address value, and with no principal
            ' address loaded the result is Nothing.
            Return If(_CodigoPoblacionTmp, direcciones1?.CodigoMunicipio)
        End Get
        Set(value As String)
            ' Setting Nothing returns to the principal address's town on the next read.
            _CodigoPoblacionTmp = value
        End Set
    End Property
    <NotMapped> Public Property CodigoPostalTmp As String
        Get
            Return If(_CodigoPostalTmp, direcciones1?.CodigoPostal)
        End Get
        Set(value As String)
            _CodigoPostalTmp = value
        End Set
    End Property
    Public Property CuentaContable As String
    Public Property Email As String
    Public Property EsClienteSA As Boolean
    Public Property EsClienteSG As Boolean
    Public Property EsContrarioSiniestro As Boolean
    Public Property EsProveedor As Boolean
    Public Property EsTaller As Boolean
    ' The dates without their time, as the supplement differences print them.
    <NotMapped> Public ReadOnly Property FechaExpCarnetSinHora As String
        Get
            ' ToShortDateString uses the current culture's short date pattern, and a missing date
            ' gives an empty string rather than Nothing.
            Return If(FechaExpedicionCarnet.HasValue, FechaExpedicionCarnet.Value.ToShortDateString(), "")
        End Get
    End Property
    Public Property FechaExpedicionCarnet As Date?
    Public Property FechaNacimiento As Date?
    <NotMapped> Public ReadOnly Property FechaNacimientoSinHora As String
        Get
            Return If(FechaNacimiento.HasValue, FechaNacimiento.Value.ToShortDateString(), "")
        End Get
    End Property
    Public Property IBAN As String
    ''' <summary>
    ''' idDireccionPrincipal is a required Integer, unlike the nullable idDireccion on companias, so
    ''' every entity row carries a principal address key.
    ''' </summary>
    Public Property idDireccionPrincipal As Integer
    Public Property idSexo As Integer
    Public Property idTipoPago As Integer?
    Public Property Nombre As String
    Public Property RazonSocial As String
    Public Property Sexo As String
    Public Property Telefono1 As String
    Public Property Telefono2 As String
    Public Property VIP As Boolean
    Public Property Direccion As String
    ''' <summary>
    ''' XmlIgnore leaves every navigation out of XML serialization. A serialized entity therefore
    ''' carries its own columns plus the read-write Tmp properties; XmlSerializer skips the
    ''' read-only SinHora ones.
    ''' </summary>
    <XmlIgnore> <ForeignKey("idDireccionPrincipal")> Public Overridable Property direcciones1 As direcciones
    <XmlIgnore> Public Overridable Property direcciones As ICollection(Of direcciones) = New HashSet(Of direcciones)
    <XmlIgnore> <InverseProperty("entidades")> Public Overridable Property entidadespolizas As ICollection(Of entidadespolizas) = New HashSet(Of entidadespolizas)
    ''' <summary>
    ''' Two collections cover entidadesrelacionadas: this one pairs with the entidades navigation
    ''' (idEntidadPadre), and entidadesrelacionadas1 pairs with entidades1 (idEntidadHijo).
    ''' </summary>
    <XmlIgnore> <InverseProperty("entidades")> Public Overridable Property entidadesrelacionadas As ICollection(Of entidadesrelacionadas) = New HashSet(Of entidadesrelacionadas)
    <XmlIgnore> <InverseProperty("entidades1")> Public Overridable Property entidadesrelacionadas1 As ICollection(Of entidadesrelacionadas) = New HashSet(Of entidadesrelacionadas)
    <XmlIgnore> Public Overridable Property personasdecontactoentidades As ICollection(Of personasdecontactoentidades) = New HashSet(Of personasdecontactoentidades)
    ''' <summary>
    ''' The same split applies to polizasagrario and siniestros. Each of them refers to entidades
    ''' twice, and InverseProperty says which collection each reference fills.
    ''' </summary>
    <XmlIgnore> <InverseProperty("entidades")> Public Overridable Property polizasagrario As ICollection(Of polizasagrario) = New HashSet(Of polizasagrario)
    <XmlIgnore> <InverseProperty("entidades1")> Public Overridable Property polizasagrario1 As ICollection(Of polizasagrario) = New HashSet(Of polizasagrario)
    <XmlIgnore> <InverseProperty("entidades")> Public Overridable Property siniestros As ICollection(Of siniestros) = New HashSet(Of siniestros)
    <XmlIgnore> <InverseProperty("entidades1")> Public Overridable Property siniestros1 As ICollection(Of siniestros) = New HashSet(Of siniestros)
End Class
