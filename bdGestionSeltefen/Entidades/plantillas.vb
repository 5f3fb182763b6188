Partial Public Class plantillas
    <Key> Public Property idPlantilla As Integer
    Public Property Codigo As String
    Public Property Descripcion As String
    ''' <summary>
    ''' idFichero, idGrupo and idPermiso are all nullable, so each of the three navigations at the
    ''' end is optional.
    ''' </summary>
    Public Property idFichero As Integer?
    Public Property idGrupo As Integer?
    Public Property idPermiso As Integer?
    Public Property Observaciones As String
    ''' <summary>
    ''' Oculta is a String, not a Boolean, unlike TipoListado.
    ''' </summary>
    Public Property Oculta As String
    Public Property Plantilla As Byte()
    Public Property TipoListado As Boolean
    ''' <summary>
    ''' idGrupo points into the shared enumeraciones lookup table, as it does in procesos and
    ''' planeslineas.
    ''' </summary>
    <ForeignKey("idGrupo")> Public Overridable Property enumeraciones As enumeraciones
    <ForeignKey("idFichero")> Public Overridable Property ficheros As ficheros
    <ForeignKey("idPermiso")> Public Overridable Property permisos As permisos
End Class
