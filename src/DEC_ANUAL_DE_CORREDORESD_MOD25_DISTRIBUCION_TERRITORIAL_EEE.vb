' Maps a per-country row to and from XML through XmlSerializer, with the same _PJ amounts as the
' MOD25 per-country row plus a numeric NCODDISTRIBUCION. TRIMESTRE, CLAVE, NCODDISTRIBUCION and
' NCODPAIS carry no flag. Each Decimal is written only while its ...Specified partner is True, and
' the partner is set when the element is read.
Imports System.Xml.Serialization

<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0"),  _
 System.SerializableAttribute(),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ComponentModel.DesignerCategoryAttribute("code"),  _
 System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=true)>  _
Public Class DEC_ANUAL_DE_CORREDORESD_MOD25_DISTRIBUCION_TERRITORIAL_EEE
    
    ''' <summary>
    ''' Has no flag, so it is always written, as Date.MinValue if never set.
    ''' </summary>
    Private tRIMESTREField As Date
    
    Private cLAVEField As String
    
    ''' <summary>
    ''' A Short with no Specified flag is always serialized, so an instance that never sets it still
    ''' writes 0. A value outside the Short range in incoming XML makes deserialization fail.
    ''' </summary>
    Private nCODDISTRIBUCIONField As Short
    
    Private nCODPAISField As String
    
    ''' <summary>
    ''' Its 0 default is indistinguishable from a real zero except through NVALPRIMAS_PJSpecified.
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
    
    Public Property NCODDISTRIBUCION() As Short
        Get
            Return Me.nCODDISTRIBUCIONField
        End Get
        Set(value As Short)
            Me.nCODDISTRIBUCIONField = value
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
    ''' Kept out of the XML by XmlIgnore and matched to NVALPRIMAS_PJ by its name pattern.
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
    ''' As with the other amounts, assigning a value here without setting NRATNOVIDA_PJSpecified to
    ''' True produces no element on write.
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
