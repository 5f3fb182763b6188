Partial Public Class gestionessiniestros
    ''' <summary>
    ''' Primary key. idTipo links to tiposgestionsiniestros, while idTipoGestion and idGestion are
    ''' plain nullable Integers with no navigation here.
    ''' </summary>
    <Key> Public Property idGestionSiniestro As Integer
    Public Property FechaIntroduccion As Date
    Public Property FechaRealizacionAccion As Date
    ''' <summary>
    ''' Of the four dates, only FechaIntroduccion and FechaRealizacionAccion are required.
    ''' </summary>
    Public Property FechaRecordatorio As Date?
    Public Property idFichero As Integer?
    Public Property idTipo As Integer?
    Public Property idUsuarioCreador As Integer
    Public Property Descripcion As String
    Public Property FechaRenovacion As Date?
    Public Property FechaVencimiento As Date?
    Public Property idGestion As Integer?
    Public Property idTipoGestion As Integer?
    Public Property Reparado As Boolean
    Public Property tipoFechaGestion As String
    ''' <summary>
    ''' Vencido is a String, not a Boolean like Reparado, and tipoFechaGestion is free text too.
    ''' </summary>
    Public Property Vencido As String
    <ForeignKey("idFichero")> Public Overridable Property ficheros As ficheros
    <ForeignKey("idTipo")> Public Overridable Property tiposgestionsiniestros As tiposgestionsiniestros
End Class
