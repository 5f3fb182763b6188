' Stand-in for tsl5.Datos: the configuration, connection and session objects the program hands to its screens and processes.
Namespace tsl5.Datos
    Public Class DatosConfiguracionCliente
    End Class

    ' Descriptor of one database the client can connect to (what gestionseltefenEntities.bdga holds).
    Public Class BaseDatos
        Public Property id As String
        Public Property Servidor As String
        Public Property DataBase As String
    End Class

    Public Class DatosConexionCliente
        Public Property BasesDatos As New List(Of BaseDatos)
    End Class

    Public Class DatosSesionCliente
        Public Property idUsuario As Integer
        Public Property idGrupoMenu As Integer
        Public Property idGruboBD As Integer
        Public Property IdSesion As Integer
    End Class
End Namespace
