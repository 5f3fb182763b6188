Partial Public Class polizasagrario
    ''' <summary>
    ''' Primary key. The collections at the end hang from it.
    ''' </summary>
    <Key> Public Property idPolizaAgrario As Integer
    Public Property anoContable As Integer?
    ''' <summary>
    ''' Among the comisiones columns, only comisionesComisionAgente is nullable. The others hold 0
    ''' on a new object until they are set.
    ''' </summary>
    Public Property comisionesComisionAgente As Double?
    Public Property comisionesComisionSeltefen As Double
    Public Property comisionesIncentivoAgente As Double
    Public Property comisionesIncentivoSeltefen As Double
    Public Property comisionesNIFNuevo As Double
    Public Property comisionesTomadorPropio As Double
    Public Property fechaPoliza As Date
    Public Property Fraccio As String
    ''' <summary>
    ''' idAgente and idSubagente are both required, but only idAgente has a navigation property.
    ''' </summary>
    Public Property idAgente As Integer
    ''' <summary>
    ''' The companias link is optional because idCia is nullable.
    ''' </summary>
    Public Property idCia As Integer?
    Public Property idSubagente As Integer
    Public Property poliza As String
    ''' <summary>
    ''' Each previstas column matches a comisiones column one for one, and all of them are
    ''' non-nullable Doubles. Nothing in this class derives totalPrevistas or totalComisiones from
    ''' them.
    ''' </summary>
    Public Property previstasComisionAgente As Double
    Public Property previstasComisionSeltefen As Double
    Public Property previstasIncentivoAgente As Double
    Public Property previstasIncentivoSeltefen As Double
    Public Property previstasNIFNuevo As Double
    Public Property previstasTomadorPropio As Double
    Public Property primaComercialNeta As Double?
    Public Property totalComisiones As Double?
    Public Property totalPrevistas As Double
    <ForeignKey("idAgente")> Public Overridable Property agentes As agentes
    <ForeignKey("idCia")> Public Overridable Property companias As companias
    ''' <summary>
    ''' There are two separate entidades navigations: entidades through idTomador and entidades1
    ''' through idAsegurado. Each needs its own ForeignKey because both target the same type.
    ''' </summary>
    Public Property idTomador As Integer?
    <ForeignKey("idTomador")> Public Overridable Property entidades As entidades
    Public Property idAsegurado As Integer?
    <ForeignKey("idAsegurado")> Public Overridable Property entidades1 As entidades
    Public Property idPlanLinea As Integer?
    <ForeignKey("idPlanLinea")> Public Overridable Property planeslineas As planeslineas
    ''' <summary>
    ''' Collections without InverseProperty rely on Entity Framework's convention to find the
    ''' foreign key on the child. All of them start empty.
    ''' </summary>
    Public Overridable Property actassiniestrosagrario As ICollection(Of actassiniestrosagrario) = New HashSet(Of actassiniestrosagrario)
    Public Overridable Property documentospolizasagrario As ICollection(Of documentospolizasagrario) = New HashSet(Of documentospolizasagrario)
    ''' <summary>
    ''' InverseProperty ties historicocomisiones and gestionespolizasagrario to the polizasagrario
    ''' navigation on each child.
    ''' </summary>
    <InverseProperty("polizasagrario")> Public Overridable Property historicocomisiones As ICollection(Of historicocomisiones) = New HashSet(Of historicocomisiones)
    Public Overridable Property modificacionespolizasagrario As ICollection(Of modificacionespolizasagrario) = New HashSet(Of modificacionespolizasagrario)
    Public Overridable Property regularizacion As ICollection(Of regularizacion) = New HashSet(Of regularizacion)
    <InverseProperty("polizasagrario")> Public Overridable Property gestionespolizasagrario As ICollection(Of gestionespolizasagrario) = New HashSet(Of gestionespolizasagrario)
End Class
