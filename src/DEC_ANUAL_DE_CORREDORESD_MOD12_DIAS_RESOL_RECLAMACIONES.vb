' Carries one record of a Date, a text key and three Decimal day values for XmlSerializer, each
' property simply reading or writing its own private field. The three Decimal members pair a zero
' initialiser with a matching DefaultValueAttribute, so zero and absence mean the same thing in
' the XML.
Imports System.Xml.Serialization


<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0")> _
<System.SerializableAttribute()> _
<System.Diagnostics.DebuggerStepThroughAttribute()> _
<System.ComponentModel.DesignerCategoryAttribute("code")> _
<System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True)> _
Public Class DEC_ANUAL_DE_CORREDORESD_MOD12_DIAS_RESOL_RECLAMACIONES
    
    Private tRIMESTREField As Date
    
    Private cLAVEField As String
    
    ''' <summary>
    ''' Starting at zero keeps a fresh object equal to the declared default, so none of these three
    ''' values is written until it is set to something else.
    ''' </summary>
    Private nVALSAC_DIAField As Decimal = New Decimal(0)
    
    Private nVALDEFSAC_DIAField As Decimal = New Decimal(0)
    
    Private nVALDEFDEF_DIAField As Decimal = New Decimal(0)
    
    Public Property TRIMESTRE() As Date
        Get
            Return Me.tRIMESTREField
        End Get
        Set
            Me.tRIMESTREField = value
        End Set
    End Property
    
    Public Property CLAVE() As String
        Get
            Return Me.cLAVEField
        End Get
        Set
            Me.cLAVEField = value
        End Set
    End Property
    
    ''' <summary>
    ''' Example: NVALSAC_DIA = 0 emits no element and 4.5 emits one; reading XML without the element
    ''' leaves the field at 0, and the same holds for the two properties below.
    ''' </summary>
    <System.ComponentModel.DefaultValueAttribute(GetType(Decimal), "0")> _
    Public Property NVALSAC_DIA() As Decimal
        Get
            Return Me.nVALSAC_DIAField
        End Get
        Set
            Me.nVALSAC_DIAField = value
        End Set
    End Property
    
    <System.ComponentModel.DefaultValueAttribute(GetType(Decimal), "0")> _
    Public Property NVALDEFSAC_DIA() As Decimal
        Get
            Return Me.nVALDEFSAC_DIAField
        End Get
        Set
            Me.nVALDEFSAC_DIAField = value
        End Set
    End Property
    
    <System.ComponentModel.DefaultValueAttribute(GetType(Decimal), "0")> _
    Public Property NVALDEFDEF_DIA() As Decimal
        Get
            Return Me.nVALDEFDEF_DIAField
        End Get
        Set
            Me.nVALDEFDEF_DIAField = value
        End Set
    End Property

End Class
