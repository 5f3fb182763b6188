Partial Public Class siniestros
    <Key> Public Property idSiniestro As Integer
    Public Property CiaContrario As String
    <NotMapped> Public Property CifContrarioTmp As String
    <NotMapped> Public Property CifTallerTmp As String
    <NotMapped> Public Property CodigoPoblacionContrarioTmp As String
    <NotMapped> Public Property CodigoPoblacionTallerTmp As String
    <NotMapped> Public Property CodigoPostalContrarioTmp As String
    <NotMapped> Public Property CodigoPostalTallerTmp As String
    Public Property DanosCliente As String
    Public Property DanosContrario As String
    Public Property DescripcionSiniestro As String
    <NotMapped> Public Property DomicilioContrarioTmp As String
    <NotMapped> Public Property DomicilioTallerTmp As String
    <NotMapped> Public Property EmailContrarioTmp As String
    <NotMapped> Public Property EmailTallerTmp As String
    Public Property FechaAccidente As Date?
    Public Property FechaAlta As Date
    Public Property FechaCierre As Date?
    Public Property FechaModificacion As Date
    Public Property FechaProximoRecordatorio As Date?
    Public Property idCulpa As Integer?
    Public Property idEntidadContrario As Integer?
    Public Property idEntidadTaller As Integer?
    Public Property idPoliza As Integer
    Public Property idTramitacion As Integer
    Public Property idUsuarioCreador As Integer
    Public Property idUsuarioModificador As Integer
    <NotMapped> Public Property RazonSocialContrarioTmp As String
    <NotMapped> Public Property RazonSocialTallerTmp As String
    Public Property ReferenciaCompania As String
    <NotMapped> Public Property TelefonoContrario1Tmp As String
    <NotMapped> Public Property TelefonoContrario2Tmp As String
    <NotMapped> Public Property TelefonoTallerTmp As String
    Public Property BienAsegurado As String
    Public Property BienAseguradoContrario As String
    Public Property CantidadPagada As String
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
    <ForeignKey("idEntidadContrario")> Public Overridable Property entidades As entidades
    <ForeignKey("idEntidadTaller")> Public Overridable Property entidades1 As entidades
    <ForeignKey("idPoliza")> Public Overridable Property polizassg As polizassg
    Public Overridable Property documentossiniestros As ICollection(Of documentossiniestros) = New HashSet(Of documentossiniestros)
    Public Overridable Property gestionessiniestros As ICollection(Of gestionessiniestros) = New HashSet(Of gestionessiniestros)
    Public Property NumeroPolizaContrario As String
    Public Property BienContrario As String
End Class
