' Maps one per-country row of figures to and from XML through XmlSerializer, which matches each
' public property to an element of the same name. TRIMESTRE, CLAVE and NCODPAIS have no companion
' flag and are handled on every write. Each Decimal amount is paired with a Boolean ...Specified
' property. The serializer writes an amount only while its flag is True, and it sets the flag to
' True when it reads that element. The setters only store values, so the caller must keep each
' amount and its flag in step.
Imports System.Xml.Serialization

''' <summary>
''' AnonymousType:=true means the schema type has no name of its own, so this class only describes
''' the content of an enclosing element. DebuggerStepThrough makes the debugger step over these
''' trivial property bodies.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0"),  _
 System.SerializableAttribute(),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ComponentModel.DesignerCategoryAttribute("code"),  _
 System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=true)>  _
Public Class DEC_ANUAL_DE_CORREDORESD_MOD24_DISTRIBUCION_TERRITORIAL_3P
    
    ''' <summary>
    ''' A Date defaults to Date.MinValue and has no flag here, so an instance whose TRIMESTRE was
    ''' never set still writes that minimum date.
    ''' </summary>
    Private tRIMESTREField As Date
    
    ''' <summary>
    ''' String members have no flag; XmlSerializer leaves an element out when its string is Nothing,
    ''' so CLAVE disappears from the output rather than failing.
    ''' </summary>
    Private cLAVEField As String
    
    Private nCODPAISField As String
    
    ''' <summary>
    ''' Decimal starts at 0, so after reading XML only the matching flag below tells a missing
    ''' amount apart from a real zero.
    ''' </summary>
    Private nVALPRIMAS_PFField As Decimal
    
    ''' <summary>
    ''' True after deserialization only if the NVALPRIMAS_PF element was present; otherwise it stays
    ''' False and the amount stays 0.
    ''' </summary>
    Private nVALPRIMAS_PFFieldSpecified As Boolean
    
    Private nVALPRIMAS_PJField As Decimal
    
    Private nVALPRIMAS_PJFieldSpecified As Boolean
    
    Private nRATVIDA_PFField As Decimal
    
    Private nRATVIDA_PFFieldSpecified As Boolean
    
    Private nRATVIDA_PJField As Decimal
    
    Private nRATVIDA_PJFieldSpecified As Boolean
    
    Private nRATNOVIDA_PFField As Decimal
    
    Private nRATNOVIDA_PFFieldSpecified As Boolean
    
    Private nRATNOVIDA_PJField As Decimal
    
    Private nRATNOVIDA_PJFieldSpecified As Boolean
    
    Private nVALCOMISIONField As Decimal
    
    Private nVALCOMISIONFieldSpecified As Boolean
    
    Private nVALHONORARIOS_PFField As Decimal
    
    Private nVALHONORARIOS_PFFieldSpecified As Boolean
    
    Private nVALHONORARIOS_PJField As Decimal
    
    Private nVALHONORARIOS_PJFieldSpecified As Boolean
    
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
    
    ''' <summary>
    ''' The setter does not touch NVALPRIMAS_PFSpecified. If a caller assigns 1500.25 and leaves the
    ''' flag False, no NVALPRIMAS_PF element is written.
    ''' </summary>
    Public Property NVALPRIMAS_PF() As Decimal
        Get
            Return Me.nVALPRIMAS_PFField
        End Get
        Set(value As Decimal)
            Me.nVALPRIMAS_PFField = value
        End Set
    End Property
    
    ''' <summary>
    ''' XmlIgnore keeps the flag out of the XML. XmlSerializer still finds it by the
    ''' &lt;member&gt;Specified naming pattern, reads it on write and sets it on read.
    ''' </summary>
    <System.Xml.Serialization.XmlIgnoreAttribute()>  _
    Public Property NVALPRIMAS_PFSpecified() As Boolean
        Get
            Return Me.nVALPRIMAS_PFFieldSpecified
        End Get
        Set(value As Boolean)
            Me.nVALPRIMAS_PFFieldSpecified = value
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
    
    <System.Xml.Serialization.XmlIgnoreAttribute()>  _
    Public Property NVALPRIMAS_PJSpecified() As Boolean
        Get
            Return Me.nVALPRIMAS_PJFieldSpecified
        End Get
        Set(value As Boolean)
            Me.nVALPRIMAS_PJFieldSpecified = value
        End Set
    End Property
    
    ''' <summary>
    ''' Follows the same value-plus-flag rule as NVALPRIMAS_PF. A 0 is written only when
    ''' NRATVIDA_PFSpecified is True.
    ''' </summary>
    Public Property NRATVIDA_PF() As Decimal
        Get
            Return Me.nRATVIDA_PFField
        End Get
        Set(value As Decimal)
            Me.nRATVIDA_PFField = value
        End Set
    End Property
    
    <System.Xml.Serialization.XmlIgnoreAttribute()>  _
    Public Property NRATVIDA_PFSpecified() As Boolean
        Get
            Return Me.nRATVIDA_PFFieldSpecified
        End Get
        Set(value As Boolean)
            Me.nRATVIDA_PFFieldSpecified = value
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
    ''' These amounts are split into _PF and _PJ elements like the premium and life pairs, and each
    ''' half has its own flag, so one half can be sent without the other.
    ''' </summary>
    Public Property NRATNOVIDA_PF() As Decimal
        Get
            Return Me.nRATNOVIDA_PFField
        End Get
        Set(value As Decimal)
            Me.nRATNOVIDA_PFField = value
        End Set
    End Property
    
    <System.Xml.Serialization.XmlIgnoreAttribute()>  _
    Public Property NRATNOVIDA_PFSpecified() As Boolean
        Get
            Return Me.nRATNOVIDA_PFFieldSpecified
        End Get
        Set(value As Boolean)
            Me.nRATNOVIDA_PFFieldSpecified = value
        End Set
    End Property
    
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
    
    ''' <summary>
    ''' Unlike its neighbours, this amount has no _PF/_PJ split: a single element and a single flag.
    ''' </summary>
    Public Property NVALCOMISION() As Decimal
        Get
            Return Me.nVALCOMISIONField
        End Get
        Set(value As Decimal)
            Me.nVALCOMISIONField = value
        End Set
    End Property
    
    <System.Xml.Serialization.XmlIgnoreAttribute()>  _
    Public Property NVALCOMISIONSpecified() As Boolean
        Get
            Return Me.nVALCOMISIONFieldSpecified
        End Get
        Set(value As Boolean)
            Me.nVALCOMISIONFieldSpecified = value
        End Set
    End Property
    
    ''' <summary>
    ''' Setting both NVALHONORARIOS_PF and NVALHONORARIOS_PJ is not enough; both Specified flags
    ''' must be True for both elements to appear.
    ''' </summary>
    Public Property NVALHONORARIOS_PF() As Decimal
        Get
            Return Me.nVALHONORARIOS_PFField
        End Get
        Set(value As Decimal)
            Me.nVALHONORARIOS_PFField = value
        End Set
    End Property
    
    <System.Xml.Serialization.XmlIgnoreAttribute()>  _
    Public Property NVALHONORARIOS_PFSpecified() As Boolean
        Get
            Return Me.nVALHONORARIOS_PFFieldSpecified
        End Get
        Set(value As Boolean)
            Me.nVALHONORARIOS_PFFieldSpecified = value
        End Set
    End Property
    
    Public Property NVALHONORARIOS_PJ() As Decimal
        Get
            Return Me.nVALHONORARIOS_PJField
        End Get
        Set(value As Decimal)
            Me.nVALHONORARIOS_PJField = value
        End Set
    End Property
    
    <System.Xml.Serialization.XmlIgnoreAttribute()>  _
    Public Property NVALHONORARIOS_PJSpecified() As Boolean
        Get
            Return Me.nVALHONORARIOS_PJFieldSpecified
        End Get
        Set(value As Boolean)
            Me.nVALHONORARIOS_PJFieldSpecified = value
        End Set
    End Property
    
End Class
