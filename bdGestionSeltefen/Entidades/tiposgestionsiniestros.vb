Partial Public Class tiposgestionsiniestros
    <Key> Public Property idTipoGestionSiniestro As Integer
    Public Property Codigo As String
    Public Property Descripcion As String
    ' Code and description, as the claim's action list and combo show them.
    Public Property DescripcionDetallada As String
        Get
            ' Built on every read, so for Codigo "01" and Descripcion "Parte" it gives "01 -
            ' Parte". The empty setter drops any value written to it.
            Return Codigo & " - " & Descripcion
        End Get
        Set(value As String)
        End Set
    End Property
    Public Property idFichero As Integer?
    Public Property TienePlantilla As Boolean
    Public Property idClase As Integer?
    Public Property idDestinatario As Integer?
    Public Property idTipoGestion As Integer?
    ''' <summary>
    ''' Two navigations reach enumeraciones, and each ForeignKey ties one to its own column: this
    ''' one to idDestinatario, and enumeraciones1 to idClase.
    ''' </summary>
    <ForeignKey("idDestinatario")> Public Overridable Property enumeraciones As enumeraciones
    <ForeignKey("idFichero")> Public Overridable Property ficheros As ficheros
    <ForeignKey("idClase")> Public Overridable Property enumeraciones1 As enumeraciones
End Class
