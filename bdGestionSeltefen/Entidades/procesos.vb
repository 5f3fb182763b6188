Partial Public Class procesos
    <Key> Public Property idProceso As Integer
    Public Property Accion As String
    Public Property Orden As Integer
    ''' <summary>
    ''' idFichero, idGrupo and idPermiso are all nullable, so each of the three links is optional.
    ''' </summary>
    Public Property idFichero As Integer?
    Public Property idGrupo As Integer?
    Public Property Descripcion As String
    ''' <summary>
    ''' idGrupo points into enumeraciones, the shared lookup table also used by planeslineas and
    ''' plantillas.
    ''' </summary>
    <ForeignKey("idGrupo")> Public Overridable Property enumeraciones As enumeraciones
    <ForeignKey("idFichero")> Public Overridable Property ficheros As ficheros
    Public Property idPermiso As Integer?
    <ForeignKey("idPermiso")> Public Overridable Property permisos As permisos
End Class
