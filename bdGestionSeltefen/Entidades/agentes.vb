Partial Public Class agentes
    <Key> Public Property idAgente As Integer
    Public Property CIF As String
    Public Property Codigo As String
    ''' <summary>
    ''' Both backing fields start as Nothing, and that is what makes the getters below fall back to
    ''' the linked address.
    ''' </summary>
    Friend _CodigoPoblacionTmp As String, _CodigoPostalTmp As String
    ' The town and postcode its screen edits: those of its address until others are set; the save takes them there
    ' (gestionseltefenEntities.Direcciones.vb).
    <NotMapped> Public Property CodigoPoblacionTmp As String
        Get
            ' Gives the set value, else the address's CodigoMunicipio, else Nothing. An empty
            ' string counts as set, so assigning "" hides the address value.
            Return If(_CodigoPoblacionTmp, direcciones?.CodigoMunicipio)
        End Get
        Set(value As String)
            ' Assigning Nothing brings the address value back.
            _CodigoPoblacionTmp = value
        End Set
    End Property
    <NotMapped> Public Property CodigoPostalTmp As String
        Get
            ' The postcode follows the same rule: the set value first, then the linked address's
            ' CodigoPostal.
            Return If(_CodigoPostalTmp, direcciones?.CodigoPostal)
        End Get
        Set(value As String)
            _CodigoPostalTmp = value
        End Set
    End Property
    Public Property codigoUsuarioAvant2 As String
    Public Property ComisionMayorLimiteCartera As Decimal
    Public Property ComisionMayorLimiteEmision As Double
    Public Property ComisionMenorIgualLimiteCartera As Decimal
    Public Property ComisionMenorIgualLimiteEmision As Double
    Public Property CuentaContableC As String
    Public Property CuentaContableR As String
    ''' <summary>
    ''' A text column separate from the direcciones link that the two Tmp properties read; the
    ''' invoice merge prints this one.
    ''' </summary>
    Public Property Direccion As String
    Public Property Email As String
    Public Property FechaBaja As Date?
    Public Property IBAN As String
    ''' <summary>
    ''' Optional: with no address linked, direcciones is Nothing and the Tmp getters return only
    ''' what was set.
    ''' </summary>
    Public Property idDireccion As Integer?
    Public Property idSuborganizacion As Integer?
    Public Property IRPF As Double?
    Public Property LimiteCondicionesGenerales As Integer?
    Public Property Nombre As String
    Public Property SinAcreditacion As Boolean
    Public Property Telefono1 As String
    <ForeignKey("idDireccion")> Public Overridable Property direcciones As direcciones
    ''' <summary>
    ''' The collections start as empty sets, so children can be added to a new agent straight away.
    ''' </summary>
    Public Overridable Property comisionesagentes As ICollection(Of comisionesagentes) = New HashSet(Of comisionesagentes)
    Public Overridable Property expedientesagentes As ICollection(Of expedientesagentes) = New HashSet(Of expedientesagentes)
    Public Overridable Property incentivos As ICollection(Of incentivos) = New HashSet(Of incentivos)
    Public Overridable Property personasdecontactoagentes As ICollection(Of personasdecontactoagentes) = New HashSet(Of personasdecontactoagentes)
    Public Overridable Property subagentes As ICollection(Of subagentes) = New HashSet(Of subagentes)
End Class
