' Carries one record of a Date, a text key, a text description and three optional Decimal figures
' for XmlSerializer, using the value-plus-Specified-flag pairing: each Decimal element is written
' only while its XmlIgnore'd flag is True, and reading sets the flag when the element appears.
' Nothing derives NVALMEDIAASEPOLIZAS from the other two figures; all three are stored as
' assigned.
Imports System.Xml.Serialization


<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0")> _
<System.SerializableAttribute()> _
<System.Diagnostics.DebuggerStepThroughAttribute()> _
<System.ComponentModel.DesignerCategoryAttribute("code")> _
<System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True)> _
Public Class DEC_ANUAL_DE_CORREDORESD_MOD211_POLIZAS_COLECTIVAS
    
    Private tRIMESTREField As Date
    
    Private cLAVEField As String
    
    ''' <summary>
    ''' A Nothing description is omitted from the XML instead of being written as an empty element.
    ''' </summary>
    Private sDESENTIDADField As String
    
    Private nVALPOLIZASCOLECField As Decimal
    
    ''' <summary>
    ''' Defaults to False, so NVALPOLIZASCOLEC is left out until the caller sets this flag.
    ''' </summary>
    Private nVALPOLIZASCOLECFieldSpecified As Boolean
    
    Private nVALNTOTASEGURADOSField As Decimal
    
    Private nVALNTOTASEGURADOSFieldSpecified As Boolean
    
    Private nVALMEDIAASEPOLIZASField As Decimal
    
    Private nVALMEDIAASEPOLIZASFieldSpecified As Boolean
    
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
    
    Public Property SDESENTIDAD() As String
        Get
            Return Me.sDESENTIDADField
        End Get
        Set
            Me.sDESENTIDADField = value
        End Set
    End Property
    
    Public Property NVALPOLIZASCOLEC() As Decimal
        Get
            Return Me.nVALPOLIZASCOLECField
        End Get
        Set
            Me.nVALPOLIZASCOLECField = value
        End Set
    End Property
    
    <System.Xml.Serialization.XmlIgnoreAttribute()> _
    Public Property NVALPOLIZASCOLECSpecified() As Boolean
        Get
            Return Me.nVALPOLIZASCOLECFieldSpecified
        End Get
        Set
            Me.nVALPOLIZASCOLECFieldSpecified = value
        End Set
    End Property
    
    Public Property NVALNTOTASEGURADOS() As Decimal
        Get
            Return Me.nVALNTOTASEGURADOSField
        End Get
        Set
            Me.nVALNTOTASEGURADOSField = value
        End Set
    End Property
    
    ''' <summary>
    ''' The three flags are independent, so any subset of the three figures can be sent.
    ''' </summary>
    <System.Xml.Serialization.XmlIgnoreAttribute()> _
    Public Property NVALNTOTASEGURADOSSpecified() As Boolean
        Get
            Return Me.nVALNTOTASEGURADOSFieldSpecified
        End Get
        Set
            Me.nVALNTOTASEGURADOSFieldSpecified = value
        End Set
    End Property
    
    Public Property NVALMEDIAASEPOLIZAS() As Decimal
        Get
            Return Me.nVALMEDIAASEPOLIZASField
        End Get
        Set
            Me.nVALMEDIAASEPOLIZASField = value
        End Set
    End Property
    
    ''' <summary>
    ''' Example: NVALPOLIZASCOLEC = 10 and NVALNTOTASEGURADOS = 45 with their flags True but this
    ''' one False writes two figures and no NVALMEDIAASEPOLIZAS; 4.5 is never computed here.
    ''' </summary>
    <System.Xml.Serialization.XmlIgnoreAttribute()> _
    Public Property NVALMEDIAASEPOLIZASSpecified() As Boolean
        Get
            Return Me.nVALMEDIAASEPOLIZASFieldSpecified
        End Get
        Set
            Me.nVALMEDIAASEPOLIZASFieldSpecified = value
        End Set
    End Property

End Class
