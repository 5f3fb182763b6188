' Carries one record of a Date, a text key, a Short code, a text field and a long run of optional
' Decimal amounts for XmlSerializer, each property only reading or writing its private field.
' Every Decimal property is paired with an XmlIgnore'd Boolean named after it with a Specified
' suffix: XmlSerializer writes the Decimal element only while that flag is True and, when reading,
' sets the flag True if the element was present. Callers must therefore set both the value and its
' flag before serialising, in either order; a value set without its flag is silently dropped.
Imports System.Xml.Serialization


''' <summary>
''' These attributes mark the type as tool-generated, let runtime formatters serialise its private
''' fields including the flags, make the debugger step over its accessors and keep designers from
''' opening it as a component.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0")> _
<System.SerializableAttribute()> _
<System.Diagnostics.DebuggerStepThroughAttribute()> _
<System.ComponentModel.DesignerCategoryAttribute("code")> _
<System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True)> _
Public Class DEC_ANUAL_DE_CORREDORESD_MOD211_DISTRIBUCION_CARTERA
    
    ''' <summary>
    ''' As a value type, TRIMESTRE is never omitted; an unset one is written as Date.MinValue.
    ''' </summary>
    Private tRIMESTREField As Date
    
    Private cLAVEField As String
    
    ''' <summary>
    ''' No initialiser and no DefaultValueAttribute: NCODDISTRIBUCION is 0 until set and is written
    ''' even when 0.
    ''' </summary>
    Private nCODDISTRIBUCIONField As Short
    
    ''' <summary>
    ''' Unlike the other members whose names start with N, this one is a String: it is written as
    ''' text with no numeric check and omitted when Nothing.
    ''' </summary>
    Private nCODNUMENTIDADESField As String
    
    ''' <summary>
    ''' Unlike the Decimals in the MOD12 types, these have no initialiser or DefaultValueAttribute;
    ''' whether each is written depends only on its Specified flag, so 0 is emitted whenever the
    ''' flag is True.
    ''' </summary>
    Private nVALPRIMAS_VP_PFField As Decimal
    
    ''' <summary>
    ''' Each flag field defaults to False, so a newly built object serialises none of the Decimal
    ''' amounts until their flags are switched on.
    ''' </summary>
    Private nVALPRIMAS_VP_PFFieldSpecified As Boolean
    
    Private nVALPRIMAS_VP_PJField As Decimal
    
    Private nVALPRIMAS_VP_PJFieldSpecified As Boolean
    
    Private nVALPRIMAS_VD_PFField As Decimal
    
    Private nVALPRIMAS_VD_PFFieldSpecified As Boolean
    
    Private nVALPRIMAS_VD_PJField As Decimal
    
    Private nVALPRIMAS_VD_PJFieldSpecified As Boolean
    
    Private nRATVIDAR_PFField As Decimal
    
    Private nRATVIDAR_PFFieldSpecified As Boolean
    
    Private nRATVIDAR_PJField As Decimal
    
    Private nRATVIDAR_PJFieldSpecified As Boolean
    
    Private nRATVIDAA_PFField As Decimal
    
    Private nRATVIDAA_PFFieldSpecified As Boolean
    
    Private nRATVIDAA_PJField As Decimal
    
    Private nRATVIDAA_PJFieldSpecified As Boolean
    
    Private nRATNOVIDA_PFField As Decimal
    
    Private nRATNOVIDA_PFFieldSpecified As Boolean
    
    Private nRATNOVIDA_PJField As Decimal
    
    Private nRATNOVIDA_PJFieldSpecified As Boolean
    
    Private nVALREDPROPIA_PFField As Decimal
    
    Private nVALREDPROPIA_PFFieldSpecified As Boolean
    
    Private nVALREDPROPIA_PJField As Decimal
    
    Private nVALREDPROPIA_PJFieldSpecified As Boolean
    
    Private nVALREDAUXILIARES_PFField As Decimal
    
    Private nVALREDAUXILIARES_PFFieldSpecified As Boolean
    
    Private nVALREDAUXILIARES_PJField As Decimal
    
    Private nVALREDAUXILIARES_PJFieldSpecified As Boolean
    
    Private nVALREDOTROS_PFField As Decimal
    
    Private nVALREDOTROS_PFFieldSpecified As Boolean
    
    Private nVALREDOTROS_PJField As Decimal
    
    Private nVALREDOTROS_PJFieldSpecified As Boolean
    
    Private nVALPRIMASCOBERTURA_PFField As Decimal
    
    Private nVALPRIMASCOBERTURA_PFFieldSpecified As Boolean
    
    Private nVALPRIMASCOBERTURA_PJField As Decimal
    
    Private nVALPRIMASCOBERTURA_PJFieldSpecified As Boolean
    
    Private nVALPRIMASSINCOBERTURA_PFField As Decimal
    
    Private nVALPRIMASSINCOBERTURA_PFFieldSpecified As Boolean
    
    Private nVALPRIMASSINCOBERTURA_PJField As Decimal
    
    Private nVALPRIMASSINCOBERTURA_PJFieldSpecified As Boolean
    
    Private nVALCOMISIONField As Decimal
    
    Private nVALCOMISIONFieldSpecified As Boolean
    
    Private nVALHONORARIOS_PFField As Decimal
    
    Private nVALHONORARIOS_PFFieldSpecified As Boolean
    
    Private nVALHONORARIOS_PJField As Decimal
    
    Private nVALHONORARIOS_PJFieldSpecified As Boolean
    
    ''' <summary>
    ''' Date carries a time part too; XmlSerializer writes TRIMESTRE as a full xs:dateTime, so any
    ''' time or kind set on the value travels with it.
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
    
    Public Property NCODDISTRIBUCION() As Short
        Get
            Return Me.nCODDISTRIBUCIONField
        End Get
        Set
            Me.nCODDISTRIBUCIONField = value
        End Set
    End Property
    
    Public Property NCODNUMENTIDADES() As String
        Get
            Return Me.nCODNUMENTIDADESField
        End Get
        Set
            Me.nCODNUMENTIDADESField = value
        End Set
    End Property
    
    Public Property NVALPRIMAS_VP_PF() As Decimal
        Get
            Return Me.nVALPRIMAS_VP_PFField
        End Get
        Set
            Me.nVALPRIMAS_VP_PFField = value
        End Set
    End Property
    
    ''' <summary>
    ''' XmlIgnore keeps the flag itself out of the XML; the serializer finds it by its name, so
    ''' renaming either this property or NVALPRIMAS_VP_PF breaks the pairing and the value is then
    ''' always written.
    ''' </summary>
    <System.Xml.Serialization.XmlIgnoreAttribute()> _
    Public Property NVALPRIMAS_VP_PFSpecified() As Boolean
        Get
            Return Me.nVALPRIMAS_VP_PFFieldSpecified
        End Get
        Set
            Me.nVALPRIMAS_VP_PFFieldSpecified = value
        End Set
    End Property
    
    Public Property NVALPRIMAS_VP_PJ() As Decimal
        Get
            Return Me.nVALPRIMAS_VP_PJField
        End Get
        Set
            Me.nVALPRIMAS_VP_PJField = value
        End Set
    End Property
    
    ''' <summary>
    ''' Example: NVALPRIMAS_VP_PJ = 250 with this flag False writes nothing; with it True the
    ''' element holding 250 is written.
    ''' </summary>
    <System.Xml.Serialization.XmlIgnoreAttribute()> _
    Public Property NVALPRIMAS_VP_PJSpecified() As Boolean
        Get
            Return Me.nVALPRIMAS_VP_PJFieldSpecified
        End Get
        Set
            Me.nVALPRIMAS_VP_PJFieldSpecified = value
        End Set
    End Property
    
    Public Property NVALPRIMAS_VD_PF() As Decimal
        Get
            Return Me.nVALPRIMAS_VD_PFField
        End Get
        Set
            Me.nVALPRIMAS_VD_PFField = value
        End Set
    End Property
    
    ''' <summary>
    ''' After deserialising, False here means the element was absent, while True with 0 means the
    ''' XML held an explicit zero; NVALPRIMAS_VD_PF alone cannot show the difference.
    ''' </summary>
    <System.Xml.Serialization.XmlIgnoreAttribute()> _
    Public Property NVALPRIMAS_VD_PFSpecified() As Boolean
        Get
            Return Me.nVALPRIMAS_VD_PFFieldSpecified
        End Get
        Set
            Me.nVALPRIMAS_VD_PFFieldSpecified = value
        End Set
    End Property
    
    Public Property NVALPRIMAS_VD_PJ() As Decimal
        Get
            Return Me.nVALPRIMAS_VD_PJField
        End Get
        Set
            Me.nVALPRIMAS_VD_PJField = value
        End Set
    End Property
    
    ''' <summary>
    ''' Setting this flag True without ever assigning NVALPRIMAS_VD_PJ emits the Decimal default, 0.
    ''' </summary>
    <System.Xml.Serialization.XmlIgnoreAttribute()> _
    Public Property NVALPRIMAS_VD_PJSpecified() As Boolean
        Get
            Return Me.nVALPRIMAS_VD_PJFieldSpecified
        End Get
        Set
            Me.nVALPRIMAS_VD_PJFieldSpecified = value
        End Set
    End Property
    
    ''' <summary>
    ''' Setters store the value as given; no range, sign or scale is enforced here, so any limits on
    ''' these figures must be applied by callers.
    ''' </summary>
    Public Property NRATVIDAR_PF() As Decimal
        Get
            Return Me.nRATVIDAR_PFField
        End Get
        Set
            Me.nRATVIDAR_PFField = value
        End Set
    End Property
    
    ''' <summary>
    ''' Same pairing as above: NRATVIDAR_PF is written only while this flag is True.
    ''' </summary>
    <System.Xml.Serialization.XmlIgnoreAttribute()> _
    Public Property NRATVIDAR_PFSpecified() As Boolean
        Get
            Return Me.nRATVIDAR_PFFieldSpecified
        End Get
        Set
            Me.nRATVIDAR_PFFieldSpecified = value
        End Set
    End Property
    
    Public Property NRATVIDAR_PJ() As Decimal
        Get
            Return Me.nRATVIDAR_PJField
        End Get
        Set
            Me.nRATVIDAR_PJField = value
        End Set
    End Property
    
    ''' <summary>
    ''' Clearing this flag suppresses NRATVIDAR_PJ on output but leaves its stored value intact, so
    ''' turning the flag back on restores the old figure.
    ''' </summary>
    <System.Xml.Serialization.XmlIgnoreAttribute()> _
    Public Property NRATVIDAR_PJSpecified() As Boolean
        Get
            Return Me.nRATVIDAR_PJFieldSpecified
        End Get
        Set
            Me.nRATVIDAR_PJFieldSpecified = value
        End Set
    End Property
    
    Public Property NRATVIDAA_PF() As Decimal
        Get
            Return Me.nRATVIDAA_PFField
        End Get
        Set
            Me.nRATVIDAA_PFField = value
        End Set
    End Property
    
    <System.Xml.Serialization.XmlIgnoreAttribute()> _
    Public Property NRATVIDAA_PFSpecified() As Boolean
        Get
            Return Me.nRATVIDAA_PFFieldSpecified
        End Get
        Set
            Me.nRATVIDAA_PFFieldSpecified = value
        End Set
    End Property
    
    Public Property NRATVIDAA_PJ() As Decimal
        Get
            Return Me.nRATVIDAA_PJField
        End Get
        Set
            Me.nRATVIDAA_PJField = value
        End Set
    End Property
    
    <System.Xml.Serialization.XmlIgnoreAttribute()> _
    Public Property NRATVIDAA_PJSpecified() As Boolean
        Get
            Return Me.nRATVIDAA_PJFieldSpecified
        End Get
        Set
            Me.nRATVIDAA_PJFieldSpecified = value
        End Set
    End Property
    
    Public Property NRATNOVIDA_PF() As Decimal
        Get
            Return Me.nRATNOVIDA_PFField
        End Get
        Set
            Me.nRATNOVIDA_PFField = value
        End Set
    End Property
    
    ''' <summary>
    ''' When copying records, each Decimal and its flag must be copied together; copying the value
    ''' alone leaves the copy's flag False and the figure unsent.
    ''' </summary>
    <System.Xml.Serialization.XmlIgnoreAttribute()> _
    Public Property NRATNOVIDA_PFSpecified() As Boolean
        Get
            Return Me.nRATNOVIDA_PFFieldSpecified
        End Get
        Set
            Me.nRATNOVIDA_PFFieldSpecified = value
        End Set
    End Property
    
    Public Property NRATNOVIDA_PJ() As Decimal
        Get
            Return Me.nRATNOVIDA_PJField
        End Get
        Set
            Me.nRATNOVIDA_PJField = value
        End Set
    End Property
    
    <System.Xml.Serialization.XmlIgnoreAttribute()> _
    Public Property NRATNOVIDA_PJSpecified() As Boolean
        Get
            Return Me.nRATNOVIDA_PJFieldSpecified
        End Get
        Set
            Me.nRATNOVIDA_PJFieldSpecified = value
        End Set
    End Property
    
    ''' <summary>
    ''' Decimal keeps the exact digits assigned, and XmlSerializer writes them with
    ''' invariant-culture formatting, using a dot as decimal separator whatever the current culture.
    ''' </summary>
    Public Property NVALREDPROPIA_PF() As Decimal
        Get
            Return Me.nVALREDPROPIA_PFField
        End Get
        Set
            Me.nVALREDPROPIA_PFField = value
        End Set
    End Property
    
    ''' <summary>
    ''' REDPROPIA, REDAUXILIARES and REDOTROS each come as a _PF/_PJ pair with separate flags, so
    ''' one half of a pair can be sent without the other.
    ''' </summary>
    <System.Xml.Serialization.XmlIgnoreAttribute()> _
    Public Property NVALREDPROPIA_PFSpecified() As Boolean
        Get
            Return Me.nVALREDPROPIA_PFFieldSpecified
        End Get
        Set
            Me.nVALREDPROPIA_PFFieldSpecified = value
        End Set
    End Property
    
    Public Property NVALREDPROPIA_PJ() As Decimal
        Get
            Return Me.nVALREDPROPIA_PJField
        End Get
        Set
            Me.nVALREDPROPIA_PJField = value
        End Set
    End Property
    
    <System.Xml.Serialization.XmlIgnoreAttribute()> _
    Public Property NVALREDPROPIA_PJSpecified() As Boolean
        Get
            Return Me.nVALREDPROPIA_PJFieldSpecified
        End Get
        Set
            Me.nVALREDPROPIA_PJFieldSpecified = value
        End Set
    End Property
    
    Public Property NVALREDAUXILIARES_PF() As Decimal
        Get
            Return Me.nVALREDAUXILIARES_PFField
        End Get
        Set
            Me.nVALREDAUXILIARES_PFField = value
        End Set
    End Property
    
    <System.Xml.Serialization.XmlIgnoreAttribute()> _
    Public Property NVALREDAUXILIARES_PFSpecified() As Boolean
        Get
            Return Me.nVALREDAUXILIARES_PFFieldSpecified
        End Get
        Set
            Me.nVALREDAUXILIARES_PFFieldSpecified = value
        End Set
    End Property
    
    Public Property NVALREDAUXILIARES_PJ() As Decimal
        Get
            Return Me.nVALREDAUXILIARES_PJField
        End Get
        Set
            Me.nVALREDAUXILIARES_PJField = value
        End Set
    End Property
    
    ''' <summary>
    ''' Example: NVALREDAUXILIARES_PF = 80 with its flag True and NVALREDAUXILIARES_PJ left with
    ''' this flag False produces only the _PF element, holding 80.
    ''' </summary>
    <System.Xml.Serialization.XmlIgnoreAttribute()> _
    Public Property NVALREDAUXILIARES_PJSpecified() As Boolean
        Get
            Return Me.nVALREDAUXILIARES_PJFieldSpecified
        End Get
        Set
            Me.nVALREDAUXILIARES_PJFieldSpecified = value
        End Set
    End Property
    
    Public Property NVALREDOTROS_PF() As Decimal
        Get
            Return Me.nVALREDOTROS_PFField
        End Get
        Set
            Me.nVALREDOTROS_PFField = value
        End Set
    End Property
    
    ''' <summary>
    ''' NVALREDOTROS_PF follows the same rule: with this flag False no element is written even when
    ''' the value is non-zero.
    ''' </summary>
    <System.Xml.Serialization.XmlIgnoreAttribute()> _
    Public Property NVALREDOTROS_PFSpecified() As Boolean
        Get
            Return Me.nVALREDOTROS_PFFieldSpecified
        End Get
        Set
            Me.nVALREDOTROS_PFFieldSpecified = value
        End Set
    End Property
    
    Public Property NVALREDOTROS_PJ() As Decimal
        Get
            Return Me.nVALREDOTROS_PJField
        End Get
        Set
            Me.nVALREDOTROS_PJField = value
        End Set
    End Property
    
    <System.Xml.Serialization.XmlIgnoreAttribute()> _
    Public Property NVALREDOTROS_PJSpecified() As Boolean
        Get
            Return Me.nVALREDOTROS_PJFieldSpecified
        End Get
        Set
            Me.nVALREDOTROS_PJFieldSpecified = value
        End Set
    End Property
    
    ''' <summary>
    ''' No member computes totals or checks that related amounts agree; NVALPRIMASCOBERTURA and
    ''' NVALPRIMASSINCOBERTURA values are set independently.
    ''' </summary>
    Public Property NVALPRIMASCOBERTURA_PF() As Decimal
        Get
            Return Me.nVALPRIMASCOBERTURA_PFField
        End Get
        Set
            Me.nVALPRIMASCOBERTURA_PFField = value
        End Set
    End Property
    
    ''' <summary>
    ''' On reading, a present element must hold a parsable decimal; malformed text makes Deserialize
    ''' throw rather than leave this flag False.
    ''' </summary>
    <System.Xml.Serialization.XmlIgnoreAttribute()> _
    Public Property NVALPRIMASCOBERTURA_PFSpecified() As Boolean
        Get
            Return Me.nVALPRIMASCOBERTURA_PFFieldSpecified
        End Get
        Set
            Me.nVALPRIMASCOBERTURA_PFFieldSpecified = value
        End Set
    End Property
    
    Public Property NVALPRIMASCOBERTURA_PJ() As Decimal
        Get
            Return Me.nVALPRIMASCOBERTURA_PJField
        End Get
        Set
            Me.nVALPRIMASCOBERTURA_PJField = value
        End Set
    End Property
    
    <System.Xml.Serialization.XmlIgnoreAttribute()> _
    Public Property NVALPRIMASCOBERTURA_PJSpecified() As Boolean
        Get
            Return Me.nVALPRIMASCOBERTURA_PJFieldSpecified
        End Get
        Set
            Me.nVALPRIMASCOBERTURA_PJFieldSpecified = value
        End Set
    End Property
    
    Public Property NVALPRIMASSINCOBERTURA_PF() As Decimal
        Get
            Return Me.nVALPRIMASSINCOBERTURA_PFField
        End Get
        Set
            Me.nVALPRIMASSINCOBERTURA_PFField = value
        End Set
    End Property
    
    <System.Xml.Serialization.XmlIgnoreAttribute()> _
    Public Property NVALPRIMASSINCOBERTURA_PFSpecified() As Boolean
        Get
            Return Me.nVALPRIMASSINCOBERTURA_PFFieldSpecified
        End Get
        Set
            Me.nVALPRIMASSINCOBERTURA_PFFieldSpecified = value
        End Set
    End Property
    
    Public Property NVALPRIMASSINCOBERTURA_PJ() As Decimal
        Get
            Return Me.nVALPRIMASSINCOBERTURA_PJField
        End Get
        Set
            Me.nVALPRIMASSINCOBERTURA_PJField = value
        End Set
    End Property
    
    <System.Xml.Serialization.XmlIgnoreAttribute()> _
    Public Property NVALPRIMASSINCOBERTURA_PJSpecified() As Boolean
        Get
            Return Me.nVALPRIMASSINCOBERTURA_PJFieldSpecified
        End Get
        Set
            Me.nVALPRIMASSINCOBERTURA_PJFieldSpecified = value
        End Set
    End Property
    
    ''' <summary>
    ''' NVALCOMISION is a single amount with no _PF/_PJ split, unlike its neighbours, but follows
    ''' the same flag rule.
    ''' </summary>
    Public Property NVALCOMISION() As Decimal
        Get
            Return Me.nVALCOMISIONField
        End Get
        Set
            Me.nVALCOMISIONField = value
        End Set
    End Property
    
    ''' <summary>
    ''' Example: NVALCOMISION = 0 with this flag True writes an element holding 0, whereas the MOD12
    ''' values would omit a 0.
    ''' </summary>
    <System.Xml.Serialization.XmlIgnoreAttribute()> _
    Public Property NVALCOMISIONSpecified() As Boolean
        Get
            Return Me.nVALCOMISIONFieldSpecified
        End Get
        Set
            Me.nVALCOMISIONFieldSpecified = value
        End Set
    End Property
    
    Public Property NVALHONORARIOS_PF() As Decimal
        Get
            Return Me.nVALHONORARIOS_PFField
        End Get
        Set
            Me.nVALHONORARIOS_PFField = value
        End Set
    End Property
    
    <System.Xml.Serialization.XmlIgnoreAttribute()> _
    Public Property NVALHONORARIOS_PFSpecified() As Boolean
        Get
            Return Me.nVALHONORARIOS_PFFieldSpecified
        End Get
        Set
            Me.nVALHONORARIOS_PFFieldSpecified = value
        End Set
    End Property
    
    Public Property NVALHONORARIOS_PJ() As Decimal
        Get
            Return Me.nVALHONORARIOS_PJField
        End Get
        Set
            Me.nVALHONORARIOS_PJField = value
        End Set
    End Property
    
    ''' <summary>
    ''' Last pairing in the type: NVALHONORARIOS_PJ is written only while this flag is True, as with
    ''' every Decimal above.
    ''' </summary>
    <System.Xml.Serialization.XmlIgnoreAttribute()> _
    Public Property NVALHONORARIOS_PJSpecified() As Boolean
        Get
            Return Me.nVALHONORARIOS_PJFieldSpecified
        End Get
        Set
            Me.nVALHONORARIOS_PJFieldSpecified = value
        End Set
    End Property

End Class
