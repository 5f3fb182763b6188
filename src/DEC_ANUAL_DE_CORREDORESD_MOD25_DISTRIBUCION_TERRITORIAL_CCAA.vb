' Maps a per-region row to and from XML through XmlSerializer. It is keyed by TRIMESTRE, CLAVE and
' NCODCCAA instead of a country code. The life amount is carried as two elements, NRATVIDAR_PJ and
' NRATVIDAA_PJ, next to the premium and non-life amounts. Every Decimal has a ...Specified flag
' that decides whether it is written and records whether it was read, so each value and its flag
' must be set together.
Imports System.Xml.Serialization

<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0"),  _
 System.SerializableAttribute(),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ComponentModel.DesignerCategoryAttribute("code"),  _
 System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=true)>  _
Public Class DEC_ANUAL_DE_CORREDORESD_MOD25_DISTRIBUCION_TERRITORIAL_CCAA
    
    ''' <summary>
    ''' Always serialized because it has no flag; an unset value is Date.MinValue.
    ''' </summary>
    Private tRIMESTREField As Date
    
    Private cLAVEField As String
    
    ''' <summary>
    ''' Kept as a String rather than a number, so its text goes into and out of the XML without
    ''' numeric conversion.
    ''' </summary>
    Private nCODCCAAField As String
    
    Private nVALPRIMAS_PJField As Decimal
    
    Private nVALPRIMAS_PJFieldSpecified As Boolean
    
    ''' <summary>
    ''' This amount and NRATVIDAA_PJ have separate flags, so either can be sent alone or both
    ''' together.
    ''' </summary>
    Private nRATVIDAR_PJField As Decimal
    
    Private nRATVIDAR_PJFieldSpecified As Boolean
    
    Private nRATVIDAA_PJField As Decimal
    
    Private nRATVIDAA_PJFieldSpecified As Boolean
    
    ''' <summary>
    ''' Defaults to 0. After reading, NRATNOVIDA_PJSpecified False means the element was missing,
    ''' not that the amount was zero.
    ''' </summary>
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
    
    Public Property NCODCCAA() As String
        Get
            Return Me.nCODCCAAField
        End Get
        Set(value As String)
            Me.nCODCCAAField = value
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
    
    Public Property NRATVIDAR_PJ() As Decimal
        Get
            Return Me.nRATVIDAR_PJField
        End Get
        Set(value As Decimal)
            Me.nRATVIDAR_PJField = value
        End Set
    End Property
    
    ''' <summary>
    ''' XmlIgnore keeps this flag out of the XML; XmlSerializer pairs it with NRATVIDAR_PJ purely by
    ''' its name.
    ''' </summary>
    <System.Xml.Serialization.XmlIgnoreAttribute()>  _
    Public Property NRATVIDAR_PJSpecified() As Boolean
        Get
            Return Me.nRATVIDAR_PJFieldSpecified
        End Get
        Set(value As Boolean)
            Me.nRATVIDAR_PJFieldSpecified = value
        End Set
    End Property
    
    Public Property NRATVIDAA_PJ() As Decimal
        Get
            Return Me.nRATVIDAA_PJField
        End Get
        Set(value As Decimal)
            Me.nRATVIDAA_PJField = value
        End Set
    End Property
    
    <System.Xml.Serialization.XmlIgnoreAttribute()>  _
    Public Property NRATVIDAA_PJSpecified() As Boolean
        Get
            Return Me.nRATVIDAA_PJFieldSpecified
        End Get
        Set(value As Boolean)
            Me.nRATVIDAA_PJFieldSpecified = value
        End Set
    End Property
    
    ''' <summary>
    ''' The setter only stores the value. For example, 75.5 with the flag still False writes nothing
    ''' for NRATNOVIDA_PJ.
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
