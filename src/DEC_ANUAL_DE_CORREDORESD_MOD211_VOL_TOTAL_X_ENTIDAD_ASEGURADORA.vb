' Carries one record of a Date, a text key, three further text fields and a set of optional
' Decimal figures for XmlSerializer, each property a plain accessor over its private field. Every
' Decimal has a Boolean partner ending in Specified, marked XmlIgnore, that decides whether its
' element is written and is set True on reading when the element exists. The text members are
' written whenever they are not Nothing, while each Decimal is written only while its flag is
' True, so building a complete record means assigning values and flags together.
Imports System.Xml.Serialization


<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0")> _
<System.SerializableAttribute()> _
<System.Diagnostics.DebuggerStepThroughAttribute()> _
<System.ComponentModel.DesignerCategoryAttribute("code")> _
<System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True)> _
Public Class DEC_ANUAL_DE_CORREDORESD_MOD211_VOL_TOTAL_X_ENTIDAD_ASEGURADORA
    
    Private tRIMESTREField As Date
    
    ''' <summary>
    ''' A Nothing key is left out of the XML rather than written empty.
    ''' </summary>
    Private cLAVEField As String
    
    ''' <summary>
    ''' STIPOACT, SCLAVEENT and SDESDENOMINACION are free text: no length, pattern or list of
    ''' allowed values is enforced here.
    ''' </summary>
    Private sTIPOACTField As String
    
    Private sCLAVEENTField As String
    
    Private sDESDENOMINACIONField As String
    
    ''' <summary>
    ''' No initialiser or DefaultValueAttribute: each Decimal here is 0 until set and is written,
    ''' even as 0, whenever its flag is True.
    ''' </summary>
    Private nVALPRIMASVT_PFField As Decimal
    
    ''' <summary>
    ''' False by default, so NVALPRIMASVT_PF is omitted from a freshly built record.
    ''' </summary>
    Private nVALPRIMASVT_PFFieldSpecified As Boolean
    
    Private nVALPRIMASVT_PJField As Decimal
    
    Private nVALPRIMASVT_PJFieldSpecified As Boolean
    
    Private nVALPRIMASNP_PFField As Decimal
    
    Private nVALPRIMASNP_PFFieldSpecified As Boolean
    
    Private nVALPRIMASNP_PJField As Decimal
    
    Private nVALPRIMASNP_PJFieldSpecified As Boolean
    
    Private nVALPOLIZASVT_PFField As Decimal
    
    Private nVALPOLIZASVT_PFFieldSpecified As Boolean
    
    Private nVALPOLIZASVT_PJField As Decimal
    
    Private nVALPOLIZASVT_PJFieldSpecified As Boolean
    
    Private nVALPOLIZASNP_PFField As Decimal
    
    Private nVALPOLIZASNP_PFFieldSpecified As Boolean
    
    Private nVALPOLIZASNP_PJField As Decimal
    
    Private nVALPOLIZASNP_PJFieldSpecified As Boolean
    
    Private nVALPOLIZASNC_PFField As Decimal
    
    Private nVALPOLIZASNC_PFFieldSpecified As Boolean
    
    Private nVALPOLIZASNC_PJField As Decimal
    
    Private nVALPOLIZASNC_PJFieldSpecified As Boolean
    
    Private nVALCOMISION_PERField As Decimal
    
    Private nVALCOMISION_PERFieldSpecified As Boolean
    
    Private nVALCOMISION_ABOField As Decimal
    
    Private nVALCOMISION_ABOFieldSpecified As Boolean
    
    ''' <summary>
    ''' TRIMESTRE is always written, as a full xs:dateTime; an unset value goes out as
    ''' Date.MinValue.
    ''' </summary>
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
    
    Public Property STIPOACT() As String
        Get
            Return Me.sTIPOACTField
        End Get
        Set
            Me.sTIPOACTField = value
        End Set
    End Property
    
    Public Property SCLAVEENT() As String
        Get
            Return Me.sCLAVEENTField
        End Get
        Set
            Me.sCLAVEENTField = value
        End Set
    End Property
    
    Public Property SDESDENOMINACION() As String
        Get
            Return Me.sDESDENOMINACIONField
        End Get
        Set
            Me.sDESDENOMINACIONField = value
        End Set
    End Property
    
    Public Property NVALPRIMASVT_PF() As Decimal
        Get
            Return Me.nVALPRIMASVT_PFField
        End Get
        Set
            Me.nVALPRIMASVT_PFField = value
        End Set
    End Property
    
    ''' <summary>
    ''' The serializer links this flag to NVALPRIMASVT_PF by name; XmlIgnore keeps the flag itself
    ''' from appearing as an element.
    ''' </summary>
    <System.Xml.Serialization.XmlIgnoreAttribute()> _
    Public Property NVALPRIMASVT_PFSpecified() As Boolean
        Get
            Return Me.nVALPRIMASVT_PFFieldSpecified
        End Get
        Set
            Me.nVALPRIMASVT_PFFieldSpecified = value
        End Set
    End Property
    
    Public Property NVALPRIMASVT_PJ() As Decimal
        Get
            Return Me.nVALPRIMASVT_PJField
        End Get
        Set
            Me.nVALPRIMASVT_PJField = value
        End Set
    End Property
    
    ''' <summary>
    ''' Example: NVALPRIMASVT_PJ = 1200 with this flag True writes the element; clearing the flag
    ''' later hides it again without erasing 1200.
    ''' </summary>
    <System.Xml.Serialization.XmlIgnoreAttribute()> _
    Public Property NVALPRIMASVT_PJSpecified() As Boolean
        Get
            Return Me.nVALPRIMASVT_PJFieldSpecified
        End Get
        Set
            Me.nVALPRIMASVT_PJFieldSpecified = value
        End Set
    End Property
    
    Public Property NVALPRIMASNP_PF() As Decimal
        Get
            Return Me.nVALPRIMASNP_PFField
        End Get
        Set
            Me.nVALPRIMASNP_PFField = value
        End Set
    End Property
    
    ''' <summary>
    ''' After reading XML, True here with NVALPRIMASNP_PF = 0 means the element held 0; False means
    ''' it was missing.
    ''' </summary>
    <System.Xml.Serialization.XmlIgnoreAttribute()> _
    Public Property NVALPRIMASNP_PFSpecified() As Boolean
        Get
            Return Me.nVALPRIMASNP_PFFieldSpecified
        End Get
        Set
            Me.nVALPRIMASNP_PFFieldSpecified = value
        End Set
    End Property
    
    Public Property NVALPRIMASNP_PJ() As Decimal
        Get
            Return Me.nVALPRIMASNP_PJField
        End Get
        Set
            Me.nVALPRIMASNP_PJField = value
        End Set
    End Property
    
    ''' <summary>
    ''' Setting NVALPRIMASNP_PJ never switches this flag on, so forgetting it drops the figure
    ''' silently.
    ''' </summary>
    <System.Xml.Serialization.XmlIgnoreAttribute()> _
    Public Property NVALPRIMASNP_PJSpecified() As Boolean
        Get
            Return Me.nVALPRIMASNP_PJFieldSpecified
        End Get
        Set
            Me.nVALPRIMASNP_PJFieldSpecified = value
        End Set
    End Property
    
    Public Property NVALPOLIZASVT_PF() As Decimal
        Get
            Return Me.nVALPOLIZASVT_PFField
        End Get
        Set
            Me.nVALPOLIZASVT_PFField = value
        End Set
    End Property
    
    ''' <summary>
    ''' NVALPOLIZASVT_PF and the other POLIZAS members are Decimal like the PRIMAS members, so
    ''' fractional values are accepted and written as given.
    ''' </summary>
    <System.Xml.Serialization.XmlIgnoreAttribute()> _
    Public Property NVALPOLIZASVT_PFSpecified() As Boolean
        Get
            Return Me.nVALPOLIZASVT_PFFieldSpecified
        End Get
        Set
            Me.nVALPOLIZASVT_PFFieldSpecified = value
        End Set
    End Property
    
    Public Property NVALPOLIZASVT_PJ() As Decimal
        Get
            Return Me.nVALPOLIZASVT_PJField
        End Get
        Set
            Me.nVALPOLIZASVT_PJField = value
        End Set
    End Property
    
    <System.Xml.Serialization.XmlIgnoreAttribute()> _
    Public Property NVALPOLIZASVT_PJSpecified() As Boolean
        Get
            Return Me.nVALPOLIZASVT_PJFieldSpecified
        End Get
        Set
            Me.nVALPOLIZASVT_PJFieldSpecified = value
        End Set
    End Property
    
    Public Property NVALPOLIZASNP_PF() As Decimal
        Get
            Return Me.nVALPOLIZASNP_PFField
        End Get
        Set
            Me.nVALPOLIZASNP_PFField = value
        End Set
    End Property
    
    ''' <summary>
    ''' Values are stored as assigned; negative figures are neither rejected nor adjusted by any
    ''' setter.
    ''' </summary>
    <System.Xml.Serialization.XmlIgnoreAttribute()> _
    Public Property NVALPOLIZASNP_PFSpecified() As Boolean
        Get
            Return Me.nVALPOLIZASNP_PFFieldSpecified
        End Get
        Set
            Me.nVALPOLIZASNP_PFFieldSpecified = value
        End Set
    End Property
    
    Public Property NVALPOLIZASNP_PJ() As Decimal
        Get
            Return Me.nVALPOLIZASNP_PJField
        End Get
        Set
            Me.nVALPOLIZASNP_PJField = value
        End Set
    End Property
    
    <System.Xml.Serialization.XmlIgnoreAttribute()> _
    Public Property NVALPOLIZASNP_PJSpecified() As Boolean
        Get
            Return Me.nVALPOLIZASNP_PJFieldSpecified
        End Get
        Set
            Me.nVALPOLIZASNP_PJFieldSpecified = value
        End Set
    End Property
    
    Public Property NVALPOLIZASNC_PF() As Decimal
        Get
            Return Me.nVALPOLIZASNC_PFField
        End Get
        Set
            Me.nVALPOLIZASNC_PFField = value
        End Set
    End Property
    
    ''' <summary>
    ''' Each _PF/_PJ pair has two flags, so one side can be reported without the other.
    ''' </summary>
    <System.Xml.Serialization.XmlIgnoreAttribute()> _
    Public Property NVALPOLIZASNC_PFSpecified() As Boolean
        Get
            Return Me.nVALPOLIZASNC_PFFieldSpecified
        End Get
        Set
            Me.nVALPOLIZASNC_PFFieldSpecified = value
        End Set
    End Property
    
    Public Property NVALPOLIZASNC_PJ() As Decimal
        Get
            Return Me.nVALPOLIZASNC_PJField
        End Get
        Set
            Me.nVALPOLIZASNC_PJField = value
        End Set
    End Property
    
    ''' <summary>
    ''' Example: NVALPOLIZASNC_PJ = 3 with this flag False and NVALPOLIZASNC_PF = 0 with its flag
    ''' True writes only a _PF element holding 0.
    ''' </summary>
    <System.Xml.Serialization.XmlIgnoreAttribute()> _
    Public Property NVALPOLIZASNC_PJSpecified() As Boolean
        Get
            Return Me.nVALPOLIZASNC_PJFieldSpecified
        End Get
        Set
            Me.nVALPOLIZASNC_PJFieldSpecified = value
        End Set
    End Property
    
    ''' <summary>
    ''' NVALCOMISION_PER and NVALCOMISION_ABO are separate values; nothing here combines them or
    ''' checks one against the other.
    ''' </summary>
    Public Property NVALCOMISION_PER() As Decimal
        Get
            Return Me.nVALCOMISION_PERField
        End Get
        Set
            Me.nVALCOMISION_PERField = value
        End Set
    End Property
    
    ''' <summary>
    ''' A malformed number in the NVALCOMISION_PER element makes deserialisation throw rather than
    ''' leaving this flag False.
    ''' </summary>
    <System.Xml.Serialization.XmlIgnoreAttribute()> _
    Public Property NVALCOMISION_PERSpecified() As Boolean
        Get
            Return Me.nVALCOMISION_PERFieldSpecified
        End Get
        Set
            Me.nVALCOMISION_PERFieldSpecified = value
        End Set
    End Property
    
    Public Property NVALCOMISION_ABO() As Decimal
        Get
            Return Me.nVALCOMISION_ABOField
        End Get
        Set
            Me.nVALCOMISION_ABOField = value
        End Set
    End Property
    
    ''' <summary>
    ''' Last pairing: NVALCOMISION_ABO is written only while this flag is True.
    ''' </summary>
    <System.Xml.Serialization.XmlIgnoreAttribute()> _
    Public Property NVALCOMISION_ABOSpecified() As Boolean
        Get
            Return Me.nVALCOMISION_ABOFieldSpecified
        End Get
        Set
            Me.nVALCOMISION_ABOFieldSpecified = value
        End Set
    End Property

End Class
