' Carries one record of a Date, a text key, two Short codes and three Decimal values for
' XmlSerializer, each property a plain accessor over its own private field. The Decimal members
' default to zero and are left out of the XML while zero, whereas the Short codes are always
' written.
Imports System.Xml.Serialization


<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0")> _
<System.SerializableAttribute()> _
<System.Diagnostics.DebuggerStepThroughAttribute()> _
<System.ComponentModel.DesignerCategoryAttribute("code")> _
<System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True)> _
Public Class DEC_ANUAL_DE_CORREDORESD_MOD12_NUM_RECLAMACIONES
    
    Private tRIMESTREField As Date
    
    ''' <summary>
    ''' A Nothing CLAVE is omitted from the XML rather than written as an empty element.
    ''' </summary>
    Private cLAVEField As String
    
    ''' <summary>
    ''' NCODANO and NCODTIPO start at 0 but lack DefaultValueAttribute, so a code of 0 still appears
    ''' as an element.
    ''' </summary>
    Private nCODANOField As Short = 0
    
    Private nCODTIPOField As Short = 0
    
    Private nVALSACField As Decimal = New Decimal(0)
    
    Private nVALDEFSACField As Decimal = New Decimal(0)
    
    Private nVALDEFDEFField As Decimal = New Decimal(0)
    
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
    
    Public Property NCODANO() As Short
        Get
            Return Me.nCODANOField
        End Get
        Set
            Me.nCODANOField = value
        End Set
    End Property
    
    Public Property NCODTIPO() As Short
        Get
            Return Me.nCODTIPOField
        End Get
        Set
            Me.nCODTIPOField = value
        End Set
    End Property
    
    ''' <summary>
    ''' Example: NVALSAC left at 0 produces no element, and deserialising either XML without it or
    ''' XML holding 0 yields 0, so an explicit zero cannot be told apart from absence.
    ''' </summary>
    <System.ComponentModel.DefaultValueAttribute(GetType(Decimal), "0")> _
    Public Property NVALSAC() As Decimal
        Get
            Return Me.nVALSACField
        End Get
        Set
            Me.nVALSACField = value
        End Set
    End Property
    
    <System.ComponentModel.DefaultValueAttribute(GetType(Decimal), "0")> _
    Public Property NVALDEFSAC() As Decimal
        Get
            Return Me.nVALDEFSACField
        End Get
        Set
            Me.nVALDEFSACField = value
        End Set
    End Property
    
    <System.ComponentModel.DefaultValueAttribute(GetType(Decimal), "0")> _
    Public Property NVALDEFDEF() As Decimal
        Get
            Return Me.nVALDEFDEFField
        End Get
        Set
            Me.nVALDEFDEFField = value
        End Set
    End Property

End Class
