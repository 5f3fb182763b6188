Partial Public Class gestionesrecibos
    <Key> Public Property idGestion As Integer
    Public Property Fecha As Date
    ''' <summary>
    ''' FormaComunicacion and Tipo are enum-typed, so they are stored as the enum's underlying
    ''' number.
    ''' </summary>
    Public Property FormaComunicacion As FormaComunicacionEnum
    Public Property GestionesRealizadas As String
    Public Property idFichero As Integer?
    ''' <summary>
    ''' idRecibo is required, while the file and the user are optional.
    ''' </summary>
    Public Property idRecibo As Integer
    Public Property idUsuario As Integer?
    Public Property Tipo As TipoGestionEnum
    <ForeignKey("idFichero")> Public Overridable Property ficheros As ficheros
    <ForeignKey("idRecibo")> Public Overridable Property recibos As recibos
    <ForeignKey("idUsuario")> Public Overridable Property usuarios As usuarios
End Class
