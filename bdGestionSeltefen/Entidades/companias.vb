Partial Public Class companias
    ''' <summary>
    ''' Primary key; comisionesagentes and comisionescompanias point here through their idCompania.
    ''' </summary>
    <Key> Public Property idCompania As Integer
    Public Property CIF As String
    Public Property Codigo As String
    Public Property CodigoDGS As String
    ' Code and name, as lists show them; stored, so that a query can sort by it.
    Public Property CodigoNombre As String
        Get
            ' The setter discards its value, so anything loaded is replaced by this concatenation.
            ' The & operator treats a Nothing part as empty: Codigo "07" with Nombre Nothing gives
            ' "07 - ".
            Return Codigo & " - " & Nombre
        End Get
        Set(value As String)
        End Set
    End Property
    ''' <summary>
    ''' These fields are Friend rather than Private, so code in the same assembly can read them
    ''' directly and tell a value the screen set from the address fallback the properties below
    ''' return.
    ''' </summary>
    Friend _CodigoPoblacionTmp As String, _CodigoPostalTmp As String
    ' The town and postcode its screen edits: those of its address until others are set; the save takes them there
    ' (gestionseltefenEntities.Direcciones.vb).
    <NotMapped> Public Property CodigoPoblacionTmp As String
        Get
            ' If returns the field unless it is Nothing, so an empty string set here hides the
            ' address value. With no address linked or loaded, ?. yields Nothing.
            Return If(_CodigoPoblacionTmp, direcciones?.CodigoMunicipio)
        End Get
        Set(value As String)
            ' Setting Nothing brings back the address value on the next read.
            _CodigoPoblacionTmp = value
        End Set
    End Property
    <NotMapped> Public Property CodigoPostalTmp As String
        Get
            Return If(_CodigoPostalTmp, direcciones?.CodigoPostal)
        End Get
        Set(value As String)
            _CodigoPostalTmp = value
        End Set
    End Property
    Public Property Direccion As String
    Public Property emailLiquidacion As String
    Public Property FechaAlta As Date
    Public Property FechaBaja As Date?
    Public Property FormaLiquidacion As Integer
    Public Property IBANLiquidacion As String
    Public Property LimiteRemesa As Integer
    Public Property Nombre As String
    Public Property Sufijo As String
    Public Property Clave As String
    Public Property Domicilio As String
    Public Property Liquidacion As String
    Public Property Telefono As String
    Public Property Usuario As String
    Public Property idDireccion As Integer?
    ''' <summary>
    ''' idDireccion is nullable, so a company may have no address; that is why the Tmp getters use
    ''' ?.
    ''' </summary>
    <ForeignKey("idDireccion")> Public Overridable Property direcciones As direcciones
    ''' <summary>
    ''' Every collection starts as an empty HashSet, so a new company can take children without a
    ''' Nothing check. InverseProperty pairs this collection with comisionescompanias.companias.
    ''' </summary>
    <InverseProperty("companias")> Public Overridable Property comisionescompanias As ICollection(Of comisionescompanias) = New HashSet(Of comisionescompanias)
    Public Overridable Property comisionlineacompania As ICollection(Of comisionlineacompania) = New HashSet(Of comisionlineacompania)
    Public Overridable Property departamentoscontactocompanias As ICollection(Of departamentoscontactocompanias) = New HashSet(Of departamentoscontactocompanias)
    Public Overridable Property excepcionesciasramos As ICollection(Of excepcionesciasramos) = New HashSet(Of excepcionesciasramos)
    Public Overridable Property personasdecontactocompanias As ICollection(Of personasdecontactocompanias) = New HashSet(Of personasdecontactocompanias)
End Class
