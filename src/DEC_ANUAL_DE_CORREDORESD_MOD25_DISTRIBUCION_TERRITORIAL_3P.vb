' Maps a per-country row to and from XML through XmlSerializer. It keeps the TRIMESTRE, CLAVE and
' NCODPAIS keys of the MOD24 row but carries only the _PJ amounts. Each Decimal has a Boolean
' ...Specified partner. The serializer writes the amount only when its partner is True and sets
' the partner when it reads the element, so callers must set both together.
Imports System.Xml.Serialization

<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0"),  _
 System.SerializableAttribute(),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ComponentModel.DesignerCategoryAttribute("code"),  _
 System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=true)>  _
Public Class DEC_ANUAL_DE_CORREDORESD_MOD25_DISTRIBUCION_TERRITORIAL_3P
    
    ''' <summary>
    ''' Has no flag and is always written; if never assigned it carries Date.MinValue.
    ''' </summary>
    Private tRIMESTREField As Date
    
    Private cLAVEField As String
    
    ''' <summary>
    ''' A Nothing value omits the NCODPAIS element, since strings are not flag-controlled.
    ''' </summary>
    Private nCODPAISField As String
    
    ''' <summary>
    ''' Stays 0 after reading XML that lacks this element; NVALPRIMAS_PJSpecified is what records
    ''' absence.
    ''' </summary>
    Private nVALPRIMAS_PJField As Decimal
    
    Private nVALPRIMAS_PJFieldSpecified As Boolean
    
    Private nRATVIDA_PJField As Decimal
    
    Private nRATVIDA_PJFieldSpecified As Boolean
    
    Private nRATNOVIDA_PJField As Decimal
    
    Private nRATNOVIDA_PJFieldSpecified As Boolean
    
    Public Property TRIMESTRE() As Date
        Get
            Return Me.tRIMESTREField
        End Get
        Set(value As Date)
            Me.tRIMESTREField = value
        End Set
    End Property
    
    Public Property CLAVE() As String
        Get
            Return Me.cLAVEField
        End Get
        Set(value As String)
            Me.cLAVEField = value
        End Set
    End Property
    
    Public Property NCODPAIS() As String
        Get
            Return Me.nCODPAISField
        End Get
        Set(value As String)
            Me.nCODPAISField = value
        End Set
    End Property
    
    Public Property NVALPRIMAS_PJ() As Decimal
        Get
            Return Me.nVALPRIMAS_PJField
        End Get
        Set(value As Decimal)
            Me.nVALPRIMAS_PJField = value
        End Set
    End Property
    
    ''' <summary>
    ''' Excluded from the XML by XmlIgnore. XmlSerializer still uses it by name to decide whether
    ''' NVALPRIMAS_PJ is emitted.
    ''' </summary>
    <System.Xml.Serialization.XmlIgnoreAttribute()>  _
    Public Property NVALPRIMAS_PJSpecified() As Boolean
        Get
            Return Me.nVALPRIMAS_PJFieldSpecified
        End Get
        Set(value As Boolean)
            Me.nVALPRIMAS_PJFieldSpecified = value
        End Set
    End Property
    
    Public Property NRATVIDA_PJ() As Decimal
        Get
            Return Me.nRATVIDA_PJField
        End Get
        Set(value As Decimal)
            Me.nRATVIDA_PJField = value
        End Set
    End Property
    
    <System.Xml.Serialization.XmlIgnoreAttribute()>  _
    Public Property NRATVIDA_PJSpecified() As Boolean
        Get
            Return Me.nRATVIDA_PJFieldSpecified
        End Get
        Set(value As Boolean)
            Me.nRATVIDA_PJFieldSpecified = value
        End Set
    End Property
    
    ''' <summary>
    ''' For example, assigning 250 here with NRATNOVIDA_PJSpecified False leaves NRATNOVIDA_PJ out
    ''' of the output entirely.
    ''' </summary>
    Public Property NRATNOVIDA_PJ() As Decimal
        Get
            Return Me.nRATNOVIDA_PJField
        End Get
        Set(value As Decimal)
            Me.nRATNOVIDA_PJField = value
        End Set
    End Property
    
    <System.Xml.Serialization.XmlIgnoreAttribute()>  _
    Public Property NRATNOVIDA_PJSpecified() As Boolean
        Get
            Return Me.nRATNOVIDA_PJFieldSpecified
        End Get
        Set(value As Boolean)
            Me.nRATNOVIDA_PJFieldSpecified = value
        End Set
    End Property
    
End Class
