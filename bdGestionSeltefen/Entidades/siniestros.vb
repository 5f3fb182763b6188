Partial Public Class siniestros
    ''' <summary>
    ''' Primary key. documentossiniestros and gestionessiniestros at the end hang from it.
    ''' </summary>
    <Key> Public Property idSiniestro As Integer
    Public Property CiaContrario As String
    ' The screen's other party and garage (*Tmp, read by the save) are the stored columns its editors bind; the town
    ' code has no column.
    <NotMapped> Public Property CifContrarioTmp As String
        Get
            ' The property is NotMapped and adds no column of its own. A value written through it
            ' lands in CIFContrario and is saved as that column.
            Return CIFContrario
        End Get
        Set(value As String)
            CIFContrario = value
        End Set
    End Property
    <NotMapped> Public Property CifTallerTmp As String
        Get
            ' This is the same pass-through for CIFTaller. The wrapper and the column differ only
            ' in the case of the name.
            Return CIFTaller
        End Get
        Set(value As String)
            CIFTaller = value
        End Set
    End Property
    ''' <summary>
    ''' Unlike the other Tmp properties, these two are auto-properties with their own storage.
    ''' Values set here are never saved and are lost when the object is reloaded.
    ''' </summary>
    <NotMapped> Public Property CodigoPoblacionContrarioTmp As String
    <NotMapped> Public Property CodigoPoblacionTallerTmp As String
    <NotMapped> Public Property CodigoPostalContrarioTmp As String
        Get
            ' Writes go straight to CodigoPostalContrario, so assigning Nothing clears the stored
            ' column too.
            Return CodigoPostalContrario
        End Get
        Set(value As String)
            CodigoPostalContrario = value
        End Set
    End Property
    <NotMapped> Public Property CodigoPostalTallerTmp As String
        Get
            ' This is the same pass-through for CodigoPostalTaller.
            Return CodigoPostalTaller
        End Get
        Set(value As String)
            CodigoPostalTaller = value
        End Set
    End Property
    Public Property DanosCliente As String
    Public Property DanosContrario As String
    Public Property DescripcionSiniestro As String
    ''' <summary>
    ''' Each Domicilio, Email, RazonSocial and Telefono Tmp property below touches only its one
    ''' stored column, with no trimming or validation.
    ''' </summary>
    <NotMapped> Public Property DomicilioContrarioTmp As String
        Get
            Return DomicilioContrario
        End Get
        Set(value As String)
            DomicilioContrario = value
        End Set
    End Property
    <NotMapped> Public Property DomicilioTallerTmp As String
        Get
            Return DomicilioTaller
        End Get
        Set(value As String)
            DomicilioTaller = value
        End Set
    End Property
    <NotMapped> Public Property EmailContrarioTmp As String
        Get
            Return EmailContrario
        End Get
        Set(value As String)
            EmailContrario = value
        End Set
    End Property
    <NotMapped> Public Property EmailTallerTmp As String
        Get
            Return EmailTaller
        End Get
        Set(value As String)
            EmailTaller = value
        End Set
    End Property
    ''' <summary>
    ''' FechaAlta and FechaModificacion are required. The accident, closing and reminder dates are
    ''' nullable.
    ''' </summary>
    Public Property FechaAccidente As Date?
    Public Property FechaAlta As Date
    Public Property FechaCierre As Date?
    Public Property FechaModificacion As Date
    Public Property FechaProximoRecordatorio As Date?
    ''' <summary>
    ''' idCulpa is a nullable integer with no navigation, kept alongside the separate Culpa text
    ''' column.
    ''' </summary>
    Public Property idCulpa As Integer?
    ''' <summary>
    ''' Both party links point into entidades: entidades through idEntidadContrario and entidades1
    ''' through idEntidadTaller. Both are optional.
    ''' </summary>
    Public Property idEntidadContrario As Integer?
    Public Property idEntidadTaller As Integer?
    ''' <summary>
    ''' idPoliza is required, so every row belongs to one polizassg row.
    ''' </summary>
    Public Property idPoliza As Integer
    ''' <summary>
    ''' idTramitacion, idUsuarioCreador and idUsuarioModificador are required integers with no
    ''' navigation.
    ''' </summary>
    Public Property idTramitacion As Integer
    Public Property idUsuarioCreador As Integer
    Public Property idUsuarioModificador As Integer
    ''' <summary>
    ''' RazonSocialContrarioTmp and RazonSocialTallerTmp pass straight through to the stored columns
    ''' of the same base name.
    ''' </summary>
    <NotMapped> Public Property RazonSocialContrarioTmp As String
        Get
            Return RazonSocialContrario
        End Get
        Set(value As String)
            RazonSocialContrario = value
        End Set
    End Property
    <NotMapped> Public Property RazonSocialTallerTmp As String
        Get
            Return RazonSocialTaller
        End Get
        Set(value As String)
            RazonSocialTaller = value
        End Set
    End Property
    Public Property ReferenciaCompania As String
    ''' <summary>
    ''' The Telefono Tmp properties map one to one onto TelefonoContrario1, TelefonoContrario2 and
    ''' TelefonoTaller.
    ''' </summary>
    <NotMapped> Public Property TelefonoContrario1Tmp As String
        Get
            Return TelefonoContrario1
        End Get
        Set(value As String)
            TelefonoContrario1 = value
        End Set
    End Property
    <NotMapped> Public Property TelefonoContrario2Tmp As String
        Get
            Return TelefonoContrario2
        End Get
        Set(value As String)
            TelefonoContrario2 = value
        End Set
    End Property
    <NotMapped> Public Property TelefonoTallerTmp As String
        Get
            Return TelefonoTaller
        End Get
        Set(value As String)
            TelefonoTaller = value
        End Set
    End Property
    Public Property BienAsegurado As String
    Public Property BienAseguradoContrario As String
    ''' <summary>
    ''' CantidadPagada is stored as text, not as a number, so any arithmetic on it needs parsing
    ''' first.
    ''' </summary>
    Public Property CantidadPagada As String
    ''' <summary>
    ''' These are the stored columns behind the Tmp wrappers above. Binding either name reads and
    ''' writes the same value.
    ''' </summary>
    Public Property CIFContrario As String
    Public Property CIFTaller As String
    Public Property Coberturas As String
    Public Property CodigoPostalContrario As String
    Public Property CodigoPostalTaller As String
    Public Property Culpa As String
    Public Property Descripcion As String
    Public Property DomicilioContrario As String
    Public Property DomicilioTaller As String
    Public Property EmailContrario As String
    Public Property EmailTaller As String
    Public Property Matricula As String
    Public Property MatriculaContrario As String
    Public Property NombreAseguradoraPorCIFContrario As String
    Public Property PoblacionContrario As String
    Public Property PoblacionTaller As String
    Public Property ProvinciaContrario As String
    Public Property ProvinciaTaller As String
    Public Property RazonSocialContrario As String
    Public Property RazonSocialTaller As String
    Public Property TelefonoContrario1 As String
    Public Property TelefonoContrario2 As String
    Public Property TelefonoTaller As String
    Public Property Tramitacion As String
    Public Property tsSoloLectura As String
    ''' <summary>
    ''' Each of these navigations needs an explicit ForeignKey because entidades is targeted twice.
    ''' </summary>
    <ForeignKey("idEntidadContrario")> Public Overridable Property entidades As entidades
    <ForeignKey("idEntidadTaller")> Public Overridable Property entidades1 As entidades
    <ForeignKey("idPoliza")> Public Overridable Property polizassg As polizassg
    ''' <summary>
    ''' Without InverseProperty, Entity Framework finds the foreign key on these children by
    ''' convention. Both collections start empty.
    ''' </summary>
    Public Overridable Property documentossiniestros As ICollection(Of documentossiniestros) = New HashSet(Of documentossiniestros)
    Public Overridable Property gestionessiniestros As ICollection(Of gestionessiniestros) = New HashSet(Of gestionessiniestros)
    ''' <summary>
    ''' NumeroPolizaContrario and BienContrario are plain stored strings with no Tmp wrapper.
    ''' </summary>
    Public Property NumeroPolizaContrario As String
    Public Property BienContrario As String
End Class
