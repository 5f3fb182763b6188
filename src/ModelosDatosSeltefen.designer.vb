#Region " Datos XML/XSD "

''' <remarks/>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0"),  _
 System.SerializableAttribute(),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ComponentModel.DesignerCategoryAttribute("code"),  _
 System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=true)>  _
Partial Public Class DEC_ANUAL_DE_CORREDORESD_MOD22_23_DISTRIBUCION_CARTERA_RAMOS
    
    Private tRIMESTREField As Date
    
    Private cLAVEField As String
    
    Private nCODDISTRIBField As Short
    
    Private nCODGRAMOField As Short
    
    Private nCODRAMOField As Short
    
    Private nCODDTRAMOField As Short
    
    Private nLISTARAMOSField As Short
    
    Private nLISTARAMOSFieldSpecified As Boolean
    
    Private nVALPRIMAS_PFField As Decimal
    
    Private nVALPRIMAS_PFFieldSpecified As Boolean
    
    Private nVALPRIMAS_PJField As Decimal
    
    Private nVALPRIMAS_PJFieldSpecified As Boolean
    
    Private nRATPRIMAS_PFField As Decimal
    
    Private nRATPRIMAS_PFFieldSpecified As Boolean
    
    Private nRATPRIMAS_PJField As Decimal
    
    Private nRATPRIMAS_PJFieldSpecified As Boolean
    
    Private nVALPRIMAS_INV_FSField As Decimal
    
    Private nVALPRIMAS_INV_FSFieldSpecified As Boolean
    
    Private nVALCOMISIONESField As Decimal
    
    Private nVALCOMISIONESFieldSpecified As Boolean
    
    Private nVALHONORARIOS_PFField As Decimal
    
    Private nVALHONORARIOS_PFFieldSpecified As Boolean
    
    Private nVALHONORARIOS_PJField As Decimal
    
    Private nVALHONORARIOS_PJFieldSpecified As Boolean
    
    '''<remarks/>
    Public Property TRIMESTRE() As Date
        Get
            Return Me.tRIMESTREField
        End Get
        Set
            Me.tRIMESTREField = value
        End Set
    End Property
    
    '''<remarks/>
    Public Property CLAVE() As String
        Get
            Return Me.cLAVEField
        End Get
        Set
            Me.cLAVEField = value
        End Set
    End Property
    
    '''<remarks/>
    Public Property NCODDISTRIB() As Short
        Get
            Return Me.nCODDISTRIBField
        End Get
        Set
            Me.nCODDISTRIBField = value
        End Set
    End Property
    
    '''<remarks/>
    Public Property NCODGRAMO() As Short
        Get
            Return Me.nCODGRAMOField
        End Get
        Set
            Me.nCODGRAMOField = value
        End Set
    End Property
    
    '''<remarks/>
    Public Property NCODRAMO() As Short
        Get
            Return Me.nCODRAMOField
        End Get
        Set
            Me.nCODRAMOField = value
        End Set
    End Property
    
    '''<remarks/>
    Public Property NCODDTRAMO() As Short
        Get
            Return Me.nCODDTRAMOField
        End Get
        Set
            Me.nCODDTRAMOField = value
        End Set
    End Property
    
    '''<remarks/>
    Public Property NLISTARAMOS() As Short
        Get
            Return Me.nLISTARAMOSField
        End Get
        Set
            Me.nLISTARAMOSField = value
        End Set
    End Property
    
    '''<remarks/>
    <System.Xml.Serialization.XmlIgnoreAttribute()>  _
    Public Property NLISTARAMOSSpecified() As Boolean
        Get
            Return Me.nLISTARAMOSFieldSpecified
        End Get
        Set
            Me.nLISTARAMOSFieldSpecified = value
        End Set
    End Property
    
    '''<remarks/>
    Public Property NVALPRIMAS_PF() As Decimal
        Get
            Return Me.nVALPRIMAS_PFField
        End Get
        Set
            Me.nVALPRIMAS_PFField = value
        End Set
    End Property
    
    '''<remarks/>
    <System.Xml.Serialization.XmlIgnoreAttribute()>  _
    Public Property NVALPRIMAS_PFSpecified() As Boolean
        Get
            Return Me.nVALPRIMAS_PFFieldSpecified
        End Get
        Set
            Me.nVALPRIMAS_PFFieldSpecified = value
        End Set
    End Property
    
    '''<remarks/>
    Public Property NVALPRIMAS_PJ() As Decimal
        Get
            Return Me.nVALPRIMAS_PJField
        End Get
        Set
            Me.nVALPRIMAS_PJField = value
        End Set
    End Property
    
    '''<remarks/>
    <System.Xml.Serialization.XmlIgnoreAttribute()>  _
    Public Property NVALPRIMAS_PJSpecified() As Boolean
        Get
            Return Me.nVALPRIMAS_PJFieldSpecified
        End Get
        Set
            Me.nVALPRIMAS_PJFieldSpecified = value
        End Set
    End Property
    
    '''<remarks/>
    Public Property NRATPRIMAS_PF() As Decimal
        Get
            Return Me.nRATPRIMAS_PFField
        End Get
        Set
            Me.nRATPRIMAS_PFField = value
        End Set
    End Property
    
    '''<remarks/>
    <System.Xml.Serialization.XmlIgnoreAttribute()>  _
    Public Property NRATPRIMAS_PFSpecified() As Boolean
        Get
            Return Me.nRATPRIMAS_PFFieldSpecified
        End Get
        Set
            Me.nRATPRIMAS_PFFieldSpecified = value
        End Set
    End Property
    
    '''<remarks/>
    Public Property NRATPRIMAS_PJ() As Decimal
        Get
            Return Me.nRATPRIMAS_PJField
        End Get
        Set
            Me.nRATPRIMAS_PJField = value
        End Set
    End Property
    
    '''<remarks/>
    <System.Xml.Serialization.XmlIgnoreAttribute()>  _
    Public Property NRATPRIMAS_PJSpecified() As Boolean
        Get
            Return Me.nRATPRIMAS_PJFieldSpecified
        End Get
        Set
            Me.nRATPRIMAS_PJFieldSpecified = value
        End Set
    End Property
    
    '''<remarks/>
    Public Property NVALPRIMAS_INV_FS() As Decimal
        Get
            Return Me.nVALPRIMAS_INV_FSField
        End Get
        Set
            Me.nVALPRIMAS_INV_FSField = value
        End Set
    End Property
    
    '''<remarks/>
    <System.Xml.Serialization.XmlIgnoreAttribute()>  _
    Public Property NVALPRIMAS_INV_FSSpecified() As Boolean
        Get
            Return Me.nVALPRIMAS_INV_FSFieldSpecified
        End Get
        Set
            Me.nVALPRIMAS_INV_FSFieldSpecified = value
        End Set
    End Property
    
    '''<remarks/>
    Public Property NVALCOMISIONES() As Decimal
        Get
            Return Me.nVALCOMISIONESField
        End Get
        Set
            Me.nVALCOMISIONESField = value
        End Set
    End Property
    
    '''<remarks/>
    <System.Xml.Serialization.XmlIgnoreAttribute()>  _
    Public Property NVALCOMISIONESSpecified() As Boolean
        Get
            Return Me.nVALCOMISIONESFieldSpecified
        End Get
        Set
            Me.nVALCOMISIONESFieldSpecified = value
        End Set
    End Property
    
    '''<remarks/>
    Public Property NVALHONORARIOS_PF() As Decimal
        Get
            Return Me.nVALHONORARIOS_PFField
        End Get
        Set
            Me.nVALHONORARIOS_PFField = value
        End Set
    End Property
    
    '''<remarks/>
    <System.Xml.Serialization.XmlIgnoreAttribute()>  _
    Public Property NVALHONORARIOS_PFSpecified() As Boolean
        Get
            Return Me.nVALHONORARIOS_PFFieldSpecified
        End Get
        Set
            Me.nVALHONORARIOS_PFFieldSpecified = value
        End Set
    End Property
    
    '''<remarks/>
    Public Property NVALHONORARIOS_PJ() As Decimal
        Get
            Return Me.nVALHONORARIOS_PJField
        End Get
        Set
            Me.nVALHONORARIOS_PJField = value
        End Set
    End Property
    
    '''<remarks/>
    <System.Xml.Serialization.XmlIgnoreAttribute()>  _
    Public Property NVALHONORARIOS_PJSpecified() As Boolean
        Get
            Return Me.nVALHONORARIOS_PJFieldSpecified
        End Get
        Set
            Me.nVALHONORARIOS_PJFieldSpecified = value
        End Set
    End Property
End Class

''' <remarks/>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0"),  _
 System.SerializableAttribute(),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ComponentModel.DesignerCategoryAttribute("code"),  _
 System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=true)>  _
Partial Public Class DEC_ANUAL_DE_CORREDORESD_MOD24_DISTRIBUCION_TERRITORIAL_CCAA
    
    Private tRIMESTREField As Date
    
    Private cLAVEField As String
    
    Private nCODCCAAField As String
    
    Private nVALPRIMAS_PFField As Decimal
    
    Private nVALPRIMAS_PFFieldSpecified As Boolean
    
    Private nVALPRIMAS_PJField As Decimal
    
    Private nVALPRIMAS_PJFieldSpecified As Boolean
    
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
    
    Private nVALCOMISIONField As Decimal
    
    Private nVALCOMISIONFieldSpecified As Boolean
    
    Private nVALHONORARIOS_PFField As Decimal
    
    Private nVALHONORARIOS_PFFieldSpecified As Boolean
    
    Private nVALHONORARIOS_PJField As Decimal
    
    Private nVALHONORARIOS_PJFieldSpecified As Boolean
    
    '''<remarks/>
    Public Property TRIMESTRE() As Date
        Get
            Return Me.tRIMESTREField
        End Get
        Set
            Me.tRIMESTREField = value
        End Set
    End Property
    
    '''<remarks/>
    Public Property CLAVE() As String
        Get
            Return Me.cLAVEField
        End Get
        Set
            Me.cLAVEField = value
        End Set
    End Property
    
    '''<remarks/>
    Public Property NCODCCAA() As String
        Get
            Return Me.nCODCCAAField
        End Get
        Set
            Me.nCODCCAAField = value
        End Set
    End Property
    
    '''<remarks/>
    Public Property NVALPRIMAS_PF() As Decimal
        Get
            Return Me.nVALPRIMAS_PFField
        End Get
        Set
            Me.nVALPRIMAS_PFField = value
        End Set
    End Property
    
    '''<remarks/>
    <System.Xml.Serialization.XmlIgnoreAttribute()>  _
    Public Property NVALPRIMAS_PFSpecified() As Boolean
        Get
            Return Me.nVALPRIMAS_PFFieldSpecified
        End Get
        Set
            Me.nVALPRIMAS_PFFieldSpecified = value
        End Set
    End Property
    
    '''<remarks/>
    Public Property NVALPRIMAS_PJ() As Decimal
        Get
            Return Me.nVALPRIMAS_PJField
        End Get
        Set
            Me.nVALPRIMAS_PJField = value
        End Set
    End Property
    
    '''<remarks/>
    <System.Xml.Serialization.XmlIgnoreAttribute()>  _
    Public Property NVALPRIMAS_PJSpecified() As Boolean
        Get
            Return Me.nVALPRIMAS_PJFieldSpecified
        End Get
        Set
            Me.nVALPRIMAS_PJFieldSpecified = value
        End Set
    End Property
    
    '''<remarks/>
    Public Property NRATVIDAR_PF() As Decimal
        Get
            Return Me.nRATVIDAR_PFField
        End Get
        Set
            Me.nRATVIDAR_PFField = value
        End Set
    End Property
    
    '''<remarks/>
    <System.Xml.Serialization.XmlIgnoreAttribute()>  _
    Public Property NRATVIDAR_PFSpecified() As Boolean
        Get
            Return Me.nRATVIDAR_PFFieldSpecified
        End Get
        Set
            Me.nRATVIDAR_PFFieldSpecified = value
        End Set
    End Property
    
    '''<remarks/>
    Public Property NRATVIDAR_PJ() As Decimal
        Get
            Return Me.nRATVIDAR_PJField
        End Get
        Set
            Me.nRATVIDAR_PJField = value
        End Set
    End Property
    
    '''<remarks/>
    <System.Xml.Serialization.XmlIgnoreAttribute()>  _
    Public Property NRATVIDAR_PJSpecified() As Boolean
        Get
            Return Me.nRATVIDAR_PJFieldSpecified
        End Get
        Set
            Me.nRATVIDAR_PJFieldSpecified = value
        End Set
    End Property
    
    '''<remarks/>
    Public Property NRATVIDAA_PF() As Decimal
        Get
            Return Me.nRATVIDAA_PFField
        End Get
        Set
            Me.nRATVIDAA_PFField = value
        End Set
    End Property
    
    '''<remarks/>
    <System.Xml.Serialization.XmlIgnoreAttribute()>  _
    Public Property NRATVIDAA_PFSpecified() As Boolean
        Get
            Return Me.nRATVIDAA_PFFieldSpecified
        End Get
        Set
            Me.nRATVIDAA_PFFieldSpecified = value
        End Set
    End Property
    
    '''<remarks/>
    Public Property NRATVIDAA_PJ() As Decimal
        Get
            Return Me.nRATVIDAA_PJField
        End Get
        Set
            Me.nRATVIDAA_PJField = value
        End Set
    End Property
    
    '''<remarks/>
    <System.Xml.Serialization.XmlIgnoreAttribute()>  _
    Public Property NRATVIDAA_PJSpecified() As Boolean
        Get
            Return Me.nRATVIDAA_PJFieldSpecified
        End Get
        Set
            Me.nRATVIDAA_PJFieldSpecified = value
        End Set
    End Property
    
    '''<remarks/>
    Public Property NRATNOVIDA_PF() As Decimal
        Get
            Return Me.nRATNOVIDA_PFField
        End Get
        Set
            Me.nRATNOVIDA_PFField = value
        End Set
    End Property
    
    '''<remarks/>
    <System.Xml.Serialization.XmlIgnoreAttribute()>  _
    Public Property NRATNOVIDA_PFSpecified() As Boolean
        Get
            Return Me.nRATNOVIDA_PFFieldSpecified
        End Get
        Set
            Me.nRATNOVIDA_PFFieldSpecified = value
        End Set
    End Property
    
    '''<remarks/>
    Public Property NRATNOVIDA_PJ() As Decimal
        Get
            Return Me.nRATNOVIDA_PJField
        End Get
        Set
            Me.nRATNOVIDA_PJField = value
        End Set
    End Property
    
    '''<remarks/>
    <System.Xml.Serialization.XmlIgnoreAttribute()>  _
    Public Property NRATNOVIDA_PJSpecified() As Boolean
        Get
            Return Me.nRATNOVIDA_PJFieldSpecified
        End Get
        Set
            Me.nRATNOVIDA_PJFieldSpecified = value
        End Set
    End Property
    
    '''<remarks/>
    Public Property NVALCOMISION() As Decimal
        Get
            Return Me.nVALCOMISIONField
        End Get
        Set
            Me.nVALCOMISIONField = value
        End Set
    End Property
    
    '''<remarks/>
    <System.Xml.Serialization.XmlIgnoreAttribute()>  _
    Public Property NVALCOMISIONSpecified() As Boolean
        Get
            Return Me.nVALCOMISIONFieldSpecified
        End Get
        Set
            Me.nVALCOMISIONFieldSpecified = value
        End Set
    End Property
    
    '''<remarks/>
    Public Property NVALHONORARIOS_PF() As Decimal
        Get
            Return Me.nVALHONORARIOS_PFField
        End Get
        Set
            Me.nVALHONORARIOS_PFField = value
        End Set
    End Property
    
    '''<remarks/>
    <System.Xml.Serialization.XmlIgnoreAttribute()>  _
    Public Property NVALHONORARIOS_PFSpecified() As Boolean
        Get
            Return Me.nVALHONORARIOS_PFFieldSpecified
        End Get
        Set
            Me.nVALHONORARIOS_PFFieldSpecified = value
        End Set
    End Property
    
    '''<remarks/>
    Public Property NVALHONORARIOS_PJ() As Decimal
        Get
            Return Me.nVALHONORARIOS_PJField
        End Get
        Set
            Me.nVALHONORARIOS_PJField = value
        End Set
    End Property
    
    '''<remarks/>
    <System.Xml.Serialization.XmlIgnoreAttribute()>  _
    Public Property NVALHONORARIOS_PJSpecified() As Boolean
        Get
            Return Me.nVALHONORARIOS_PJFieldSpecified
        End Get
        Set
            Me.nVALHONORARIOS_PJFieldSpecified = value
        End Set
    End Property
End Class

''' <remarks/>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0"),  _
 System.SerializableAttribute(),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ComponentModel.DesignerCategoryAttribute("code"),  _
 System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=true)>  _
Partial Public Class DEC_ANUAL_DE_CORREDORESD_MOD24_DISTRIBUCION_TERRITORIAL_EEE
    
    Private tRIMESTREField As Date
    
    Private cLAVEField As String
    
    Private nCODDISTRIBUCIONField As Short
    
    Private nCODPAISField As String
    
    Private nVALPRIMAS_PFField As Decimal
    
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
    
    '''<remarks/>
    Public Property TRIMESTRE() As Date
        Get
            Return Me.tRIMESTREField
        End Get
        Set
            Me.tRIMESTREField = value
        End Set
    End Property
    
    '''<remarks/>
    Public Property CLAVE() As String
        Get
            Return Me.cLAVEField
        End Get
        Set
            Me.cLAVEField = value
        End Set
    End Property
    
    '''<remarks/>
    Public Property NCODDISTRIBUCION() As Short
        Get
            Return Me.nCODDISTRIBUCIONField
        End Get
        Set
            Me.nCODDISTRIBUCIONField = value
        End Set
    End Property
    
    '''<remarks/>
    Public Property NCODPAIS() As String
        Get
            Return Me.nCODPAISField
        End Get
        Set
            Me.nCODPAISField = value
        End Set
    End Property
    
    '''<remarks/>
    Public Property NVALPRIMAS_PF() As Decimal
        Get
            Return Me.nVALPRIMAS_PFField
        End Get
        Set
            Me.nVALPRIMAS_PFField = value
        End Set
    End Property
    
    '''<remarks/>
    <System.Xml.Serialization.XmlIgnoreAttribute()>  _
    Public Property NVALPRIMAS_PFSpecified() As Boolean
        Get
            Return Me.nVALPRIMAS_PFFieldSpecified
        End Get
        Set
            Me.nVALPRIMAS_PFFieldSpecified = value
        End Set
    End Property
    
    '''<remarks/>
    Public Property NVALPRIMAS_PJ() As Decimal
        Get
            Return Me.nVALPRIMAS_PJField
        End Get
        Set
            Me.nVALPRIMAS_PJField = value
        End Set
    End Property
    
    '''<remarks/>
    <System.Xml.Serialization.XmlIgnoreAttribute()>  _
    Public Property NVALPRIMAS_PJSpecified() As Boolean
        Get
            Return Me.nVALPRIMAS_PJFieldSpecified
        End Get
        Set
            Me.nVALPRIMAS_PJFieldSpecified = value
        End Set
    End Property
    
    '''<remarks/>
    Public Property NRATVIDA_PF() As Decimal
        Get
            Return Me.nRATVIDA_PFField
        End Get
        Set
            Me.nRATVIDA_PFField = value
        End Set
    End Property
    
    '''<remarks/>
    <System.Xml.Serialization.XmlIgnoreAttribute()>  _
    Public Property NRATVIDA_PFSpecified() As Boolean
        Get
            Return Me.nRATVIDA_PFFieldSpecified
        End Get
        Set
            Me.nRATVIDA_PFFieldSpecified = value
        End Set
    End Property
    
    '''<remarks/>
    Public Property NRATVIDA_PJ() As Decimal
        Get
            Return Me.nRATVIDA_PJField
        End Get
        Set
            Me.nRATVIDA_PJField = value
        End Set
    End Property
    
    '''<remarks/>
    <System.Xml.Serialization.XmlIgnoreAttribute()>  _
    Public Property NRATVIDA_PJSpecified() As Boolean
        Get
            Return Me.nRATVIDA_PJFieldSpecified
        End Get
        Set
            Me.nRATVIDA_PJFieldSpecified = value
        End Set
    End Property
    
    '''<remarks/>
    Public Property NRATNOVIDA_PF() As Decimal
        Get
            Return Me.nRATNOVIDA_PFField
        End Get
        Set
            Me.nRATNOVIDA_PFField = value
        End Set
    End Property
    
    '''<remarks/>
    <System.Xml.Serialization.XmlIgnoreAttribute()>  _
    Public Property NRATNOVIDA_PFSpecified() As Boolean
        Get
            Return Me.nRATNOVIDA_PFFieldSpecified
        End Get
        Set
            Me.nRATNOVIDA_PFFieldSpecified = value
        End Set
    End Property
    
    '''<remarks/>
    Public Property NRATNOVIDA_PJ() As Decimal
        Get
            Return Me.nRATNOVIDA_PJField
        End Get
        Set
            Me.nRATNOVIDA_PJField = value
        End Set
    End Property
    
    '''<remarks/>
    <System.Xml.Serialization.XmlIgnoreAttribute()>  _
    Public Property NRATNOVIDA_PJSpecified() As Boolean
        Get
            Return Me.nRATNOVIDA_PJFieldSpecified
        End Get
        Set
            Me.nRATNOVIDA_PJFieldSpecified = value
        End Set
    End Property
    
    '''<remarks/>
    Public Property NVALCOMISION() As Decimal
        Get
            Return Me.nVALCOMISIONField
        End Get
        Set
            Me.nVALCOMISIONField = value
        End Set
    End Property
    
    '''<remarks/>
    <System.Xml.Serialization.XmlIgnoreAttribute()>  _
    Public Property NVALCOMISIONSpecified() As Boolean
        Get
            Return Me.nVALCOMISIONFieldSpecified
        End Get
        Set
            Me.nVALCOMISIONFieldSpecified = value
        End Set
    End Property
    
    '''<remarks/>
    Public Property NVALHONORARIOS_PF() As Decimal
        Get
            Return Me.nVALHONORARIOS_PFField
        End Get
        Set
            Me.nVALHONORARIOS_PFField = value
        End Set
    End Property
    
    '''<remarks/>
    <System.Xml.Serialization.XmlIgnoreAttribute()>  _
    Public Property NVALHONORARIOS_PFSpecified() As Boolean
        Get
            Return Me.nVALHONORARIOS_PFFieldSpecified
        End Get
        Set
            Me.nVALHONORARIOS_PFFieldSpecified = value
        End Set
    End Property
    
    '''<remarks/>
    Public Property NVALHONORARIOS_PJ() As Decimal
        Get
            Return Me.nVALHONORARIOS_PJField
        End Get
        Set
            Me.nVALHONORARIOS_PJField = value
        End Set
    End Property
    
    '''<remarks/>
    <System.Xml.Serialization.XmlIgnoreAttribute()>  _
    Public Property NVALHONORARIOS_PJSpecified() As Boolean
        Get
            Return Me.nVALHONORARIOS_PJFieldSpecified
        End Get
        Set
            Me.nVALHONORARIOS_PJFieldSpecified = value
        End Set
    End Property
End Class

''' <remarks/>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0"),  _
 System.SerializableAttribute(),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ComponentModel.DesignerCategoryAttribute("code"),  _
 System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=true)>  _
Partial Public Class DEC_ANUAL_DE_CORREDORESD_MOD212_DISTRIBUCION_REASEGURO
    
    Private tRIMESTREField As Date
    
    Private cLAVEField As String
    
    Private nCODREASEGUROField As Short
    
    Private nCODNUMENTIDADESField As String
    
    Private nVALPRIMASField As Decimal
    
    Private nVALPRIMASFieldSpecified As Boolean
    
    Private nRATVIDARField As Decimal
    
    Private nRATVIDARFieldSpecified As Boolean
    
    Private nRATVIDAAField As Decimal
    
    Private nRATVIDAAFieldSpecified As Boolean
    
    Private nRATNOVIDAField As Decimal
    
    Private nRATNOVIDAFieldSpecified As Boolean
    
    Private nVALREDPROPIAField As Decimal
    
    Private nVALREDPROPIAFieldSpecified As Boolean
    
    Private nVALREDAUXILIARESField As Decimal
    
    Private nVALREDAUXILIARESFieldSpecified As Boolean
    
    Private nVALREDOTROSField As Decimal
    
    Private nVALREDOTROSFieldSpecified As Boolean
    
    '''<remarks/>
    Public Property TRIMESTRE() As Date
        Get
            Return Me.tRIMESTREField
        End Get
        Set
            Me.tRIMESTREField = value
        End Set
    End Property
    
    '''<remarks/>
    Public Property CLAVE() As String
        Get
            Return Me.cLAVEField
        End Get
        Set
            Me.cLAVEField = value
        End Set
    End Property
    
    '''<remarks/>
    Public Property NCODREASEGURO() As Short
        Get
            Return Me.nCODREASEGUROField
        End Get
        Set
            Me.nCODREASEGUROField = value
        End Set
    End Property
    
    '''<remarks/>
    Public Property NCODNUMENTIDADES() As String
        Get
            Return Me.nCODNUMENTIDADESField
        End Get
        Set
            Me.nCODNUMENTIDADESField = value
        End Set
    End Property
    
    '''<remarks/>
    Public Property NVALPRIMAS() As Decimal
        Get
            Return Me.nVALPRIMASField
        End Get
        Set
            Me.nVALPRIMASField = value
        End Set
    End Property
    
    '''<remarks/>
    <System.Xml.Serialization.XmlIgnoreAttribute()>  _
    Public Property NVALPRIMASSpecified() As Boolean
        Get
            Return Me.nVALPRIMASFieldSpecified
        End Get
        Set
            Me.nVALPRIMASFieldSpecified = value
        End Set
    End Property
    
    '''<remarks/>
    Public Property NRATVIDAR() As Decimal
        Get
            Return Me.nRATVIDARField
        End Get
        Set
            Me.nRATVIDARField = value
        End Set
    End Property
    
    '''<remarks/>
    <System.Xml.Serialization.XmlIgnoreAttribute()>  _
    Public Property NRATVIDARSpecified() As Boolean
        Get
            Return Me.nRATVIDARFieldSpecified
        End Get
        Set
            Me.nRATVIDARFieldSpecified = value
        End Set
    End Property
    
    '''<remarks/>
    Public Property NRATVIDAA() As Decimal
        Get
            Return Me.nRATVIDAAField
        End Get
        Set
            Me.nRATVIDAAField = value
        End Set
    End Property
    
    '''<remarks/>
    <System.Xml.Serialization.XmlIgnoreAttribute()>  _
    Public Property NRATVIDAASpecified() As Boolean
        Get
            Return Me.nRATVIDAAFieldSpecified
        End Get
        Set
            Me.nRATVIDAAFieldSpecified = value
        End Set
    End Property
    
    '''<remarks/>
    Public Property NRATNOVIDA() As Decimal
        Get
            Return Me.nRATNOVIDAField
        End Get
        Set
            Me.nRATNOVIDAField = value
        End Set
    End Property
    
    '''<remarks/>
    <System.Xml.Serialization.XmlIgnoreAttribute()>  _
    Public Property NRATNOVIDASpecified() As Boolean
        Get
            Return Me.nRATNOVIDAFieldSpecified
        End Get
        Set
            Me.nRATNOVIDAFieldSpecified = value
        End Set
    End Property
    
    '''<remarks/>
    Public Property NVALREDPROPIA() As Decimal
        Get
            Return Me.nVALREDPROPIAField
        End Get
        Set
            Me.nVALREDPROPIAField = value
        End Set
    End Property
    
    '''<remarks/>
    <System.Xml.Serialization.XmlIgnoreAttribute()>  _
    Public Property NVALREDPROPIASpecified() As Boolean
        Get
            Return Me.nVALREDPROPIAFieldSpecified
        End Get
        Set
            Me.nVALREDPROPIAFieldSpecified = value
        End Set
    End Property
    
    '''<remarks/>
    Public Property NVALREDAUXILIARES() As Decimal
        Get
            Return Me.nVALREDAUXILIARESField
        End Get
        Set
            Me.nVALREDAUXILIARESField = value
        End Set
    End Property
    
    '''<remarks/>
    <System.Xml.Serialization.XmlIgnoreAttribute()>  _
    Public Property NVALREDAUXILIARESSpecified() As Boolean
        Get
            Return Me.nVALREDAUXILIARESFieldSpecified
        End Get
        Set
            Me.nVALREDAUXILIARESFieldSpecified = value
        End Set
    End Property
    
    '''<remarks/>
    Public Property NVALREDOTROS() As Decimal
        Get
            Return Me.nVALREDOTROSField
        End Get
        Set
            Me.nVALREDOTROSField = value
        End Set
    End Property
    
    '''<remarks/>
    <System.Xml.Serialization.XmlIgnoreAttribute()>  _
    Public Property NVALREDOTROSSpecified() As Boolean
        Get
            Return Me.nVALREDOTROSFieldSpecified
        End Get
        Set
            Me.nVALREDOTROSFieldSpecified = value
        End Set
    End Property
End Class

''' <remarks/>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0"),  _
 System.SerializableAttribute(),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ComponentModel.DesignerCategoryAttribute("code"),  _
 System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=true)>  _
Partial Public Class DEC_ANUAL_DE_CORREDORESD_MOD212_VOL_TOTAL_X_ENTIDAD_REASEGURADORA
    
    Private tRIMESTREField As Date
    
    Private cLAVEField As String
    
    Private sTIPOACTField As String
    
    Private sCLAVEENTField As String
    
    Private sDESDENOMINACIONField As String
    
    Private nVALPRIMASVTField As Decimal
    
    Private nVALPRIMASVTFieldSpecified As Boolean
    
    Private nVALPRIMASNPField As Decimal
    
    Private nVALPRIMASNPFieldSpecified As Boolean
    
    Private nVALPOLIZASVTField As Decimal
    
    Private nVALPOLIZASVTFieldSpecified As Boolean
    
    Private nVALPOLIZASNPField As Decimal
    
    Private nVALPOLIZASNPFieldSpecified As Boolean
    
    Private nVALPOLIZASNCField As Decimal
    
    Private nVALPOLIZASNCFieldSpecified As Boolean
    
    '''<remarks/>
    Public Property TRIMESTRE() As Date
        Get
            Return Me.tRIMESTREField
        End Get
        Set
            Me.tRIMESTREField = value
        End Set
    End Property
    
    '''<remarks/>
    Public Property CLAVE() As String
        Get
            Return Me.cLAVEField
        End Get
        Set
            Me.cLAVEField = value
        End Set
    End Property
    
    '''<remarks/>
    Public Property STIPOACT() As String
        Get
            Return Me.sTIPOACTField
        End Get
        Set
            Me.sTIPOACTField = value
        End Set
    End Property
    
    '''<remarks/>
    Public Property SCLAVEENT() As String
        Get
            Return Me.sCLAVEENTField
        End Get
        Set
            Me.sCLAVEENTField = value
        End Set
    End Property
    
    '''<remarks/>
    Public Property SDESDENOMINACION() As String
        Get
            Return Me.sDESDENOMINACIONField
        End Get
        Set
            Me.sDESDENOMINACIONField = value
        End Set
    End Property
    
    '''<remarks/>
    Public Property NVALPRIMASVT() As Decimal
        Get
            Return Me.nVALPRIMASVTField
        End Get
        Set
            Me.nVALPRIMASVTField = value
        End Set
    End Property
    
    '''<remarks/>
    <System.Xml.Serialization.XmlIgnoreAttribute()>  _
    Public Property NVALPRIMASVTSpecified() As Boolean
        Get
            Return Me.nVALPRIMASVTFieldSpecified
        End Get
        Set
            Me.nVALPRIMASVTFieldSpecified = value
        End Set
    End Property
    
    '''<remarks/>
    Public Property NVALPRIMASNP() As Decimal
        Get
            Return Me.nVALPRIMASNPField
        End Get
        Set
            Me.nVALPRIMASNPField = value
        End Set
    End Property
    
    '''<remarks/>
    <System.Xml.Serialization.XmlIgnoreAttribute()>  _
    Public Property NVALPRIMASNPSpecified() As Boolean
        Get
            Return Me.nVALPRIMASNPFieldSpecified
        End Get
        Set
            Me.nVALPRIMASNPFieldSpecified = value
        End Set
    End Property
    
    '''<remarks/>
    Public Property NVALPOLIZASVT() As Decimal
        Get
            Return Me.nVALPOLIZASVTField
        End Get
        Set
            Me.nVALPOLIZASVTField = value
        End Set
    End Property
    
    '''<remarks/>
    <System.Xml.Serialization.XmlIgnoreAttribute()>  _
    Public Property NVALPOLIZASVTSpecified() As Boolean
        Get
            Return Me.nVALPOLIZASVTFieldSpecified
        End Get
        Set
            Me.nVALPOLIZASVTFieldSpecified = value
        End Set
    End Property
    
    '''<remarks/>
    Public Property NVALPOLIZASNP() As Decimal
        Get
            Return Me.nVALPOLIZASNPField
        End Get
        Set
            Me.nVALPOLIZASNPField = value
        End Set
    End Property
    
    '''<remarks/>
    <System.Xml.Serialization.XmlIgnoreAttribute()>  _
    Public Property NVALPOLIZASNPSpecified() As Boolean
        Get
            Return Me.nVALPOLIZASNPFieldSpecified
        End Get
        Set
            Me.nVALPOLIZASNPFieldSpecified = value
        End Set
    End Property
    
    '''<remarks/>
    Public Property NVALPOLIZASNC() As Decimal
        Get
            Return Me.nVALPOLIZASNCField
        End Get
        Set
            Me.nVALPOLIZASNCField = value
        End Set
    End Property
    
    '''<remarks/>
    <System.Xml.Serialization.XmlIgnoreAttribute()>  _
    Public Property NVALPOLIZASNCSpecified() As Boolean
        Get
            Return Me.nVALPOLIZASNCFieldSpecified
        End Get
        Set
            Me.nVALPOLIZASNCFieldSpecified = value
        End Set
    End Property
End Class
#End Region
