' Row of the persons/companies picker (gestionseltefenEntities.Obtiene_ve_entidades).
Public Class ve_entidades
    Public Property idEntidad As Integer
    Public Property RazonSocial As String
    Public Property CIF As String
    Public Property Telefono1 As String
    Public Property Telefono2 As String
    Public Property Email As String
    Public Property Direccion As String
    Public Property CodigoPostal As String
    Public Property Poblacion As String
    Public Property Provincia As String
    ''' <summary>
    ''' FechaNacimiento is the only nullable field. The three flags are independent Booleans, so one
    ''' entity can be a workshop, a supplier and a client at the same time.
    ''' </summary>
    Public Property FechaNacimiento As Date?
    Public Property EsTaller As Boolean
    Public Property EsProveedor As Boolean
    Public Property EsClienteSG As Boolean
End Class
