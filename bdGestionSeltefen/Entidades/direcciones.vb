Imports System.Xml.Serialization

Partial Public Class direcciones
    <Key> Public Property idDireccion As Integer
    <StringLength(10)> Public Property CodigoMunicipio As String
    Public Property CodigoPostal As String
    Public Property Direccion As String
    Public Property idEntidad As Integer
    Public Property idTipo As Integer
    ' The province of its town.
    <NotMapped> Public ReadOnly Property ProvinciaTmp As String
        Get
            Return municipios?.provincias?.Nombre
        End Get
    End Property
    <NotMapped> Public Property CodigoPostalTmp As String
    ' The entity and agent screens bind the address as Domicilio; it is the stored Direccion the program reads.
    <NotMapped> Public Property Domicilio As String
        Get
            Return Direccion
        End Get
        Set(value As String)
            Direccion = value
        End Set
    End Property
    <XmlIgnore> <ForeignKey("CodigoMunicipio")> Public Overridable Property municipios As municipios
    <StringLength(10)> Public Property CodigoProvincia As String
    <XmlIgnore> <ForeignKey("CodigoProvincia")> Public Overridable Property provincias2 As provincias
End Class
