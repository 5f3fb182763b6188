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
        ' Code lists read at log-in, offered by the policy import's grid (ucImportacionPolizas): the phases a policy
        ' can be in and the forms of payment, each by the code an insurer's file writes.
        Public Property FasesPolizas As New List(Of CodigoDescripcion)
        Public Property FormasPago As New List(Of CodigoDescripcion)
    End Class

    ' One entry of a session code list.
    Public Class CodigoDescripcion
        Public Property Codigo As String
        Public Property Descripcion As String
        Public ReadOnly Property CodigoYDescripcion As String
            Get
                Return Codigo & " - " & Descripcion
            End Get
        End Property
    End Class
End Namespace
