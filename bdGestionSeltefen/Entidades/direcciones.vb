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
    Public Property Domicilio As String
    <XmlIgnore> <ForeignKey("CodigoMunicipio")> Public Overridable Property municipios As municipios
    <StringLength(10)> Public Property CodigoProvincia As String
    <XmlIgnore> <ForeignKey("CodigoProvincia")> Public Overridable Property provincias2 As provincias
End Class
