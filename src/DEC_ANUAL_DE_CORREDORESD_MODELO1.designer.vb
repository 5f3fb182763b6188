Option Strict Off
Option Explicit On

<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0"),  _
 System.SerializableAttribute(),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ComponentModel.DesignerCategoryAttribute("code"),  _
 System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=true)>  _
Public Class DEC_ANUAL_DE_CORREDORESD_MOD1_MEDIOS_PERSONALES_AFECTOS
    
    Private tRIMESTREField As Date
    
    Private cLAVEField As String
    
    Private nCODMEDIOField As Short
    
    Private nVALFP_1HField As Decimal
    
    Private nVALFP_1HFieldSpecified As Boolean
    
    Private nVALFP_1MField As Decimal
    
    Private nVALFP_1MFieldSpecified As Boolean
    
    Private nVALFP_2HField As Decimal
    
    Private nVALFP_2HFieldSpecified As Boolean
    
    Private nVALFP_2MField As Decimal
    
    Private nVALFP_2MFieldSpecified As Boolean
    
    Private nVALFP_3HField As Decimal
    
    Private nVALFP_3HFieldSpecified As Boolean
    
    Private nVALFP_3MField As Decimal
    
    Private nVALFP_3MFieldSpecified As Boolean
    
    Private nVALNIVEL1_HField As Decimal
    
    Private nVALNIVEL1_HFieldSpecified As Boolean
    
    Private nVALNIVEL1_MField As Decimal
    
    Private nVALNIVEL1_MFieldSpecified As Boolean
    
    Private nVALNIVEL2_HField As Decimal
    
    Private nVALNIVEL2_HFieldSpecified As Boolean
    
    Private nVALNIVEL2_MField As Decimal
    
    Private nVALNIVEL2_MFieldSpecified As Boolean
    
    Private nVALNIVEL3_HField As Decimal
    
    Private nVALNIVEL3_HFieldSpecified As Boolean
    
    Private nVALNIVEL3_MField As Decimal
    
    Private nVALNIVEL3_MFieldSpecified As Boolean
    
    Private nVALNIVEL4_HField As Decimal
    
    Private nVALNIVEL4_HFieldSpecified As Boolean
    
    Private nVALNIVEL4_MField As Decimal
    
    Private nVALNIVEL4_MFieldSpecified As Boolean
    
    Private nVALHORAS_HField As Decimal
    
    Private nVALHORAS_HFieldSpecified As Boolean
    
    Private nVALHORAS_MField As Decimal
    
    Private nVALHORAS_MFieldSpecified As Boolean
    
    Private bLNDFORMMEDIOS1Field As Boolean
    
    Private bLNDFORMMEDIOS1FieldSpecified As Boolean
    
    Private bLNDFORMMEDIOS2Field As Boolean
    
    Private bLNDFORMMEDIOS2FieldSpecified As Boolean
    
    Private nVALGASTOField As Decimal
    
    Private nVALGASTOFieldSpecified As Boolean
    
    Public Property TRIMESTRE() As Date
        Get
            Return Me.tRIMESTREField
        End Get
        Set(ByVal value As Date)
            Me.tRIMESTREField = value
        End Set
    End Property
    
    Public Property CLAVE() As String
        Get
            Return Me.cLAVEField
        End Get
        Set(ByVal value As String)
            Me.cLAVEField = value
        End Set
    End Property
    
    Public Property NCODMEDIO() As Short
        Get
            Return Me.nCODMEDIOField
        End Get
        Set(ByVal value As Short)
            Me.nCODMEDIOField = value
        End Set
    End Property
    
    Public Property NVALFP_1H() As Decimal
        Get
            Return Me.nVALFP_1HField
        End Get
        Set(ByVal value As Decimal)
            Me.nVALFP_1HField = value
        End Set
    End Property
    
    <System.Xml.Serialization.XmlIgnoreAttribute()>  _
    Public Property NVALFP_1HSpecified() As Boolean
        Get
            Return Me.nVALFP_1HFieldSpecified
        End Get
        Set(ByVal value As Boolean)
            Me.nVALFP_1HFieldSpecified = value
        End Set
    End Property
    
    Public Property NVALFP_1M() As Decimal
        Get
            Return Me.nVALFP_1MField
        End Get
        Set(ByVal value As Decimal)
            Me.nVALFP_1MField = value
        End Set
    End Property
    
    <System.Xml.Serialization.XmlIgnoreAttribute()>  _
    Public Property NVALFP_1MSpecified() As Boolean
        Get
            Return Me.nVALFP_1MFieldSpecified
        End Get
        Set(ByVal value As Boolean)
            Me.nVALFP_1MFieldSpecified = value
        End Set
    End Property
    
    Public Property NVALFP_2H() As Decimal
        Get
            Return Me.nVALFP_2HField
        End Get
        Set(ByVal value As Decimal)
            Me.nVALFP_2HField = value
        End Set
    End Property
    
    <System.Xml.Serialization.XmlIgnoreAttribute()>  _
    Public Property NVALFP_2HSpecified() As Boolean
        Get
            Return Me.nVALFP_2HFieldSpecified
        End Get
        Set(ByVal value As Boolean)
            Me.nVALFP_2HFieldSpecified = value
        End Set
    End Property
    
    Public Property NVALFP_2M() As Decimal
        Get
            Return Me.nVALFP_2MField
        End Get
        Set(ByVal value As Decimal)
            Me.nVALFP_2MField = value
        End Set
    End Property
    
    <System.Xml.Serialization.XmlIgnoreAttribute()>  _
    Public Property NVALFP_2MSpecified() As Boolean
        Get
            Return Me.nVALFP_2MFieldSpecified
        End Get
        Set(ByVal value As Boolean)
            Me.nVALFP_2MFieldSpecified = value
        End Set
    End Property
    
    Public Property NVALFP_3H() As Decimal
        Get
            Return Me.nVALFP_3HField
        End Get
        Set(ByVal value As Decimal)
            Me.nVALFP_3HField = value
        End Set
    End Property
    
    <System.Xml.Serialization.XmlIgnoreAttribute()>  _
    Public Property NVALFP_3HSpecified() As Boolean
        Get
            Return Me.nVALFP_3HFieldSpecified
        End Get
        Set(ByVal value As Boolean)
            Me.nVALFP_3HFieldSpecified = value
        End Set
    End Property
    
    Public Property NVALFP_3M() As Decimal
        Get
            Return Me.nVALFP_3MField
        End Get
        Set(ByVal value As Decimal)
            Me.nVALFP_3MField = value
        End Set
    End Property
    
    <System.Xml.Serialization.XmlIgnoreAttribute()>  _
    Public Property NVALFP_3MSpecified() As Boolean
        Get
            Return Me.nVALFP_3MFieldSpecified
        End Get
        Set(ByVal value As Boolean)
            Me.nVALFP_3MFieldSpecified = value
        End Set
    End Property
    
    Public Property NVALNIVEL1_H() As Decimal
        Get
            Return Me.nVALNIVEL1_HField
        End Get
        Set(ByVal value As Decimal)
            Me.nVALNIVEL1_HField = value
        End Set
    End Property
    
    <System.Xml.Serialization.XmlIgnoreAttribute()>  _
    Public Property NVALNIVEL1_HSpecified() As Boolean
        Get
            Return Me.nVALNIVEL1_HFieldSpecified
        End Get
        Set(ByVal value As Boolean)
            Me.nVALNIVEL1_HFieldSpecified = value
        End Set
    End Property
    
    Public Property NVALNIVEL1_M() As Decimal
        Get
            Return Me.nVALNIVEL1_MField
        End Get
        Set(ByVal value As Decimal)
            Me.nVALNIVEL1_MField = value
        End Set
    End Property
    
    <System.Xml.Serialization.XmlIgnoreAttribute()>  _
    Public Property NVALNIVEL1_MSpecified() As Boolean
        Get
            Return Me.nVALNIVEL1_MFieldSpecified
        End Get
        Set(ByVal value As Boolean)
            Me.nVALNIVEL1_MFieldSpecified = value
        End Set
    End Property
    
    Public Property NVALNIVEL2_H() As Decimal
        Get
            Return Me.nVALNIVEL2_HField
        End Get
        Set(ByVal value As Decimal)
            Me.nVALNIVEL2_HField = value
        End Set
    End Property
    
    <System.Xml.Serialization.XmlIgnoreAttribute()>  _
    Public Property NVALNIVEL2_HSpecified() As Boolean
        Get
            Return Me.nVALNIVEL2_HFieldSpecified
        End Get
        Set(ByVal value As Boolean)
            Me.nVALNIVEL2_HFieldSpecified = value
        End Set
    End Property
    
    Public Property NVALNIVEL2_M() As Decimal
        Get
            Return Me.nVALNIVEL2_MField
        End Get
        Set(ByVal value As Decimal)
            Me.nVALNIVEL2_MField = value
        End Set
    End Property
    
    <System.Xml.Serialization.XmlIgnoreAttribute()>  _
    Public Property NVALNIVEL2_MSpecified() As Boolean
        Get
            Return Me.nVALNIVEL2_MFieldSpecified
        End Get
        Set(ByVal value As Boolean)
            Me.nVALNIVEL2_MFieldSpecified = value
        End Set
    End Property
    
    Public Property NVALNIVEL3_H() As Decimal
        Get
            Return Me.nVALNIVEL3_HField
        End Get
        Set(ByVal value As Decimal)
            Me.nVALNIVEL3_HField = value
        End Set
    End Property
    
    <System.Xml.Serialization.XmlIgnoreAttribute()>  _
    Public Property NVALNIVEL3_HSpecified() As Boolean
        Get
            Return Me.nVALNIVEL3_HFieldSpecified
        End Get
        Set(ByVal value As Boolean)
            Me.nVALNIVEL3_HFieldSpecified = value
        End Set
    End Property
    
    Public Property NVALNIVEL3_M() As Decimal
        Get
            Return Me.nVALNIVEL3_MField
        End Get
        Set(ByVal value As Decimal)
            Me.nVALNIVEL3_MField = value
        End Set
    End Property
    
    <System.Xml.Serialization.XmlIgnoreAttribute()>  _
    Public Property NVALNIVEL3_MSpecified() As Boolean
        Get
            Return Me.nVALNIVEL3_MFieldSpecified
        End Get
        Set(ByVal value As Boolean)
            Me.nVALNIVEL3_MFieldSpecified = value
        End Set
    End Property
    
    Public Property NVALNIVEL4_H() As Decimal
        Get
            Return Me.nVALNIVEL4_HField
        End Get
        Set(ByVal value As Decimal)
            Me.nVALNIVEL4_HField = value
        End Set
    End Property
    
    <System.Xml.Serialization.XmlIgnoreAttribute()>  _
    Public Property NVALNIVEL4_HSpecified() As Boolean
        Get
            Return Me.nVALNIVEL4_HFieldSpecified
        End Get
        Set(ByVal value As Boolean)
            Me.nVALNIVEL4_HFieldSpecified = value
        End Set
    End Property
    
    Public Property NVALNIVEL4_M() As Decimal
        Get
            Return Me.nVALNIVEL4_MField
        End Get
        Set(ByVal value As Decimal)
            Me.nVALNIVEL4_MField = value
        End Set
    End Property
    
    <System.Xml.Serialization.XmlIgnoreAttribute()>  _
    Public Property NVALNIVEL4_MSpecified() As Boolean
        Get
            Return Me.nVALNIVEL4_MFieldSpecified
        End Get
        Set(ByVal value As Boolean)
            Me.nVALNIVEL4_MFieldSpecified = value
        End Set
    End Property
    
    Public Property NVALHORAS_H() As Decimal
        Get
            Return Me.nVALHORAS_HField
        End Get
        Set(ByVal value As Decimal)
            Me.nVALHORAS_HField = value
        End Set
    End Property
    
    <System.Xml.Serialization.XmlIgnoreAttribute()>  _
    Public Property NVALHORAS_HSpecified() As Boolean
        Get
            Return Me.nVALHORAS_HFieldSpecified
        End Get
        Set(ByVal value As Boolean)
            Me.nVALHORAS_HFieldSpecified = value
        End Set
    End Property
    
    Public Property NVALHORAS_M() As Decimal
        Get
            Return Me.nVALHORAS_MField
        End Get
        Set(ByVal value As Decimal)
            Me.nVALHORAS_MField = value
        End Set
    End Property
    
    <System.Xml.Serialization.XmlIgnoreAttribute()>  _
    Public Property NVALHORAS_MSpecified() As Boolean
        Get
            Return Me.nVALHORAS_MFieldSpecified
        End Get
        Set(ByVal value As Boolean)
            Me.nVALHORAS_MFieldSpecified = value
        End Set
    End Property
    
    Public Property BLNDFORMMEDIOS1() As Boolean
        Get
            Return Me.bLNDFORMMEDIOS1Field
        End Get
        Set(ByVal value As Boolean)
            Me.bLNDFORMMEDIOS1Field = value
        End Set
    End Property
    
    <System.Xml.Serialization.XmlIgnoreAttribute()>  _
    Public Property BLNDFORMMEDIOS1Specified() As Boolean
        Get
            Return Me.bLNDFORMMEDIOS1FieldSpecified
        End Get
        Set(ByVal value As Boolean)
            Me.bLNDFORMMEDIOS1FieldSpecified = value
        End Set
    End Property
    
    Public Property BLNDFORMMEDIOS2() As Boolean
        Get
            Return Me.bLNDFORMMEDIOS2Field
        End Get
        Set(ByVal value As Boolean)
            Me.bLNDFORMMEDIOS2Field = value
        End Set
    End Property
    
    <System.Xml.Serialization.XmlIgnoreAttribute()>  _
    Public Property BLNDFORMMEDIOS2Specified() As Boolean
        Get
            Return Me.bLNDFORMMEDIOS2FieldSpecified
        End Get
        Set(ByVal value As Boolean)
            Me.bLNDFORMMEDIOS2FieldSpecified = value
        End Set
    End Property
    
    Public Property NVALGASTO() As Decimal
        Get
            Return Me.nVALGASTOField
        End Get
        Set(ByVal value As Decimal)
            Me.nVALGASTOField = value
        End Set
    End Property
    
    <System.Xml.Serialization.XmlIgnoreAttribute()>  _
    Public Property NVALGASTOSpecified() As Boolean
        Get
            Return Me.nVALGASTOFieldSpecified
        End Get
        Set(ByVal value As Boolean)
            Me.nVALGASTOFieldSpecified = value
        End Set
    End Property
End Class

<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0"),  _
 System.SerializableAttribute(),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ComponentModel.DesignerCategoryAttribute("code"),  _
 System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=true)>  _
Public Class DEC_ANUAL_DE_CORREDORESD_MOD1_SEDE_PROFESIONAL
    
    Private tRIMESTREField As Date
    
    Private cLAVEField As String
    
    Private nCODREGIMENField As String
    
    Private nVALPERSONAL_HField As Decimal
    
    Private nVALPERSONAL_HFieldSpecified As Boolean
    
    Private nVALPERSONAL_MField As Decimal
    
    Private nVALPERSONAL_MFieldSpecified As Boolean
    
    Private nVALAFECTO_HField As Decimal
    
    Private nVALAFECTO_HFieldSpecified As Boolean
    
    Private nVALAFECTO_MField As Decimal
    
    Private nVALAFECTO_MFieldSpecified As Boolean
    
    Private nVALNOAFECTO_HField As Decimal
    
    Private nVALNOAFECTO_HFieldSpecified As Boolean
    
    Private nVALNOAFECTO_MField As Decimal
    
    Private nVALNOAFECTO_MFieldSpecified As Boolean
    
    Private nVALPRIMASField As Decimal
    
    Private nVALPRIMASFieldSpecified As Boolean
    
    Public Property TRIMESTRE() As Date
        Get
            Return Me.tRIMESTREField
        End Get
        Set(ByVal value As Date)
            Me.tRIMESTREField = value
        End Set
    End Property
    
    Public Property CLAVE() As String
        Get
            Return Me.cLAVEField
        End Get
        Set(ByVal value As String)
            Me.cLAVEField = value
        End Set
    End Property
    
    Public Property NCODREGIMEN() As String
        Get
            Return Me.nCODREGIMENField
        End Get
        Set(ByVal value As String)
            Me.nCODREGIMENField = value
        End Set
    End Property
    
    Public Property NVALPERSONAL_H() As Decimal
        Get
            Return Me.nVALPERSONAL_HField
        End Get
        Set(ByVal value As Decimal)
            Me.nVALPERSONAL_HField = value
        End Set
    End Property
    
    <System.Xml.Serialization.XmlIgnoreAttribute()>  _
    Public Property NVALPERSONAL_HSpecified() As Boolean
        Get
            Return Me.nVALPERSONAL_HFieldSpecified
        End Get
        Set(ByVal value As Boolean)
            Me.nVALPERSONAL_HFieldSpecified = value
        End Set
    End Property
    
    Public Property NVALPERSONAL_M() As Decimal
        Get
            Return Me.nVALPERSONAL_MField
        End Get
        Set(ByVal value As Decimal)
            Me.nVALPERSONAL_MField = value
        End Set
    End Property
    
    <System.Xml.Serialization.XmlIgnoreAttribute()>  _
    Public Property NVALPERSONAL_MSpecified() As Boolean
        Get
            Return Me.nVALPERSONAL_MFieldSpecified
        End Get
        Set(ByVal value As Boolean)
            Me.nVALPERSONAL_MFieldSpecified = value
        End Set
    End Property
    
    Public Property NVALAFECTO_H() As Decimal
        Get
            Return Me.nVALAFECTO_HField
        End Get
        Set(ByVal value As Decimal)
            Me.nVALAFECTO_HField = value
        End Set
    End Property
    
    <System.Xml.Serialization.XmlIgnoreAttribute()>  _
    Public Property NVALAFECTO_HSpecified() As Boolean
        Get
            Return Me.nVALAFECTO_HFieldSpecified
        End Get
        Set(ByVal value As Boolean)
            Me.nVALAFECTO_HFieldSpecified = value
        End Set
    End Property
    
    Public Property NVALAFECTO_M() As Decimal
        Get
            Return Me.nVALAFECTO_MField
        End Get
        Set(ByVal value As Decimal)
            Me.nVALAFECTO_MField = value
        End Set
    End Property
    
    <System.Xml.Serialization.XmlIgnoreAttribute()>  _
    Public Property NVALAFECTO_MSpecified() As Boolean
        Get
            Return Me.nVALAFECTO_MFieldSpecified
        End Get
        Set(ByVal value As Boolean)
            Me.nVALAFECTO_MFieldSpecified = value
        End Set
    End Property
    
    Public Property NVALNOAFECTO_H() As Decimal
        Get
            Return Me.nVALNOAFECTO_HField
        End Get
        Set(ByVal value As Decimal)
            Me.nVALNOAFECTO_HField = value
        End Set
    End Property
    
    <System.Xml.Serialization.XmlIgnoreAttribute()>  _
    Public Property NVALNOAFECTO_HSpecified() As Boolean
        Get
            Return Me.nVALNOAFECTO_HFieldSpecified
        End Get
        Set(ByVal value As Boolean)
            Me.nVALNOAFECTO_HFieldSpecified = value
        End Set
    End Property
    
    Public Property NVALNOAFECTO_M() As Decimal
        Get
            Return Me.nVALNOAFECTO_MField
        End Get
        Set(ByVal value As Decimal)
            Me.nVALNOAFECTO_MField = value
        End Set
    End Property
    
    <System.Xml.Serialization.XmlIgnoreAttribute()>  _
    Public Property NVALNOAFECTO_MSpecified() As Boolean
        Get
            Return Me.nVALNOAFECTO_MFieldSpecified
        End Get
        Set(ByVal value As Boolean)
            Me.nVALNOAFECTO_MFieldSpecified = value
        End Set
    End Property
    
    Public Property NVALPRIMAS() As Decimal
        Get
            Return Me.nVALPRIMASField
        End Get
        Set(ByVal value As Decimal)
            Me.nVALPRIMASField = value
        End Set
    End Property
    
    <System.Xml.Serialization.XmlIgnoreAttribute()>  _
    Public Property NVALPRIMASSpecified() As Boolean
        Get
            Return Me.nVALPRIMASFieldSpecified
        End Get
        Set(ByVal value As Boolean)
            Me.nVALPRIMASFieldSpecified = value
        End Set
    End Property
End Class

<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0"),  _
 System.SerializableAttribute(),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ComponentModel.DesignerCategoryAttribute("code"),  _
 System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=true)>  _
Public Class DEC_ANUAL_DE_CORREDORESD_MOD1_SUCURSAL
    
    Private tRIMESTREField As Date
    
    Private cLAVEField As String
    
    Private sDESDOMICILIOField As String
    
    Private sCODPROVINCIAField As String
    
    Private nVALPERSONAL_HField As Decimal
    
    Private nVALPERSONAL_HFieldSpecified As Boolean
    
    Private nVALPERSONAL_MField As Decimal
    
    Private nVALPERSONAL_MFieldSpecified As Boolean
    
    Private nVALAFECTO_HField As Decimal
    
    Private nVALAFECTO_HFieldSpecified As Boolean
    
    Private nVALAFECTO_MField As Decimal
    
    Private nVALAFECTO_MFieldSpecified As Boolean
    
    Private nVALNOAFECTO_HField As Decimal
    
    Private nVALNOAFECTO_HFieldSpecified As Boolean
    
    Private nVALNOAFECTO_MField As Decimal
    
    Private nVALNOAFECTO_MFieldSpecified As Boolean
    
    Private nVALPRIMASField As Decimal
    
    Private nVALPRIMASFieldSpecified As Boolean
    
    Public Property TRIMESTRE() As Date
        Get
            Return Me.tRIMESTREField
        End Get
        Set(ByVal value As Date)
            Me.tRIMESTREField = value
        End Set
    End Property
    
    Public Property CLAVE() As String
        Get
            Return Me.cLAVEField
        End Get
        Set(ByVal value As String)
            Me.cLAVEField = value
        End Set
    End Property
    
    Public Property SDESDOMICILIO() As String
        Get
            Return Me.sDESDOMICILIOField
        End Get
        Set(ByVal value As String)
            Me.sDESDOMICILIOField = value
        End Set
    End Property
    
    Public Property SCODPROVINCIA() As String
        Get
            Return Me.sCODPROVINCIAField
        End Get
        Set(ByVal value As String)
            Me.sCODPROVINCIAField = value
        End Set
    End Property
    
    Public Property NVALPERSONAL_H() As Decimal
        Get
            Return Me.nVALPERSONAL_HField
        End Get
        Set(ByVal value As Decimal)
            Me.nVALPERSONAL_HField = value
        End Set
    End Property
    
    <System.Xml.Serialization.XmlIgnoreAttribute()>  _
    Public Property NVALPERSONAL_HSpecified() As Boolean
        Get
            Return Me.nVALPERSONAL_HFieldSpecified
        End Get
        Set(ByVal value As Boolean)
            Me.nVALPERSONAL_HFieldSpecified = value
        End Set
    End Property
    
    Public Property NVALPERSONAL_M() As Decimal
        Get
            Return Me.nVALPERSONAL_MField
        End Get
        Set(ByVal value As Decimal)
            Me.nVALPERSONAL_MField = value
        End Set
    End Property
    
    <System.Xml.Serialization.XmlIgnoreAttribute()>  _
    Public Property NVALPERSONAL_MSpecified() As Boolean
        Get
            Return Me.nVALPERSONAL_MFieldSpecified
        End Get
        Set(ByVal value As Boolean)
            Me.nVALPERSONAL_MFieldSpecified = value
        End Set
    End Property
    
    Public Property NVALAFECTO_H() As Decimal
        Get
            Return Me.nVALAFECTO_HField
        End Get
        Set(ByVal value As Decimal)
            Me.nVALAFECTO_HField = value
        End Set
    End Property
    
    <System.Xml.Serialization.XmlIgnoreAttribute()>  _
    Public Property NVALAFECTO_HSpecified() As Boolean
        Get
            Return Me.nVALAFECTO_HFieldSpecified
        End Get
        Set(ByVal value As Boolean)
            Me.nVALAFECTO_HFieldSpecified = value
        End Set
    End Property
    
    Public Property NVALAFECTO_M() As Decimal
        Get
            Return Me.nVALAFECTO_MField
        End Get
        Set(ByVal value As Decimal)
            Me.nVALAFECTO_MField = value
        End Set
    End Property
    
    <System.Xml.Serialization.XmlIgnoreAttribute()>  _
    Public Property NVALAFECTO_MSpecified() As Boolean
        Get
            Return Me.nVALAFECTO_MFieldSpecified
        End Get
        Set(ByVal value As Boolean)
            Me.nVALAFECTO_MFieldSpecified = value
        End Set
    End Property
    
    Public Property NVALNOAFECTO_H() As Decimal
        Get
            Return Me.nVALNOAFECTO_HField
        End Get
        Set(ByVal value As Decimal)
            Me.nVALNOAFECTO_HField = value
        End Set
    End Property
    
    <System.Xml.Serialization.XmlIgnoreAttribute()>  _
    Public Property NVALNOAFECTO_HSpecified() As Boolean
        Get
            Return Me.nVALNOAFECTO_HFieldSpecified
        End Get
        Set(ByVal value As Boolean)
            Me.nVALNOAFECTO_HFieldSpecified = value
        End Set
    End Property
    
    Public Property NVALNOAFECTO_M() As Decimal
        Get
            Return Me.nVALNOAFECTO_MField
        End Get
        Set(ByVal value As Decimal)
            Me.nVALNOAFECTO_MField = value
        End Set
    End Property
    
    <System.Xml.Serialization.XmlIgnoreAttribute()>  _
    Public Property NVALNOAFECTO_MSpecified() As Boolean
        Get
            Return Me.nVALNOAFECTO_MFieldSpecified
        End Get
        Set(ByVal value As Boolean)
            Me.nVALNOAFECTO_MFieldSpecified = value
        End Set
    End Property
    
    Public Property NVALPRIMAS() As Decimal
        Get
            Return Me.nVALPRIMASField
        End Get
        Set(ByVal value As Decimal)
            Me.nVALPRIMASField = value
        End Set
    End Property
    
    <System.Xml.Serialization.XmlIgnoreAttribute()>  _
    Public Property NVALPRIMASSpecified() As Boolean
        Get
            Return Me.nVALPRIMASFieldSpecified
        End Get
        Set(ByVal value As Boolean)
            Me.nVALPRIMASFieldSpecified = value
        End Set
    End Property
End Class

<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0"),  _
 System.SerializableAttribute(),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ComponentModel.DesignerCategoryAttribute("code"),  _
 System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=true)>  _
Public Class DEC_ANUAL_DE_CORREDORESD_MOD1_MEDIOS_PERSONALES_EXTERNOS
    
    Private tRIMESTREField As Date
    
    Private cLAVEField As String
    
    Private sDECCOLABORADORField As String
    
    Private nCODMEDIOField As Short
    
    Private nVALAFECTO_HField As Decimal
    
    Private nVALAFECTO_HFieldSpecified As Boolean
    
    Private nVALAFEC_EDAD_HField As Decimal
    
    Private nVALAFEC_EDAD_HFieldSpecified As Boolean
    
    Private nVALAFECTO_MField As Decimal
    
    Private nVALAFECTO_MFieldSpecified As Boolean
    
    Private nVALAFEC_EDAD_MField As Decimal
    
    Private nVALAFEC_EDAD_MFieldSpecified As Boolean
    
    Public Property TRIMESTRE() As Date
        Get
            Return Me.tRIMESTREField
        End Get
        Set(ByVal value As Date)
            Me.tRIMESTREField = value
        End Set
    End Property
    
    Public Property CLAVE() As String
        Get
            Return Me.cLAVEField
        End Get
        Set(ByVal value As String)
            Me.cLAVEField = value
        End Set
    End Property
    
    Public Property SDECCOLABORADOR() As String
        Get
            Return Me.sDECCOLABORADORField
        End Get
        Set(ByVal value As String)
            Me.sDECCOLABORADORField = value
        End Set
    End Property
    
    Public Property NCODMEDIO() As Short
        Get
            Return Me.nCODMEDIOField
        End Get
        Set(ByVal value As Short)
            Me.nCODMEDIOField = value
        End Set
    End Property
    
    Public Property NVALAFECTO_H() As Decimal
        Get
            Return Me.nVALAFECTO_HField
        End Get
        Set(ByVal value As Decimal)
            Me.nVALAFECTO_HField = value
        End Set
    End Property
    
    <System.Xml.Serialization.XmlIgnoreAttribute()>  _
    Public Property NVALAFECTO_HSpecified() As Boolean
        Get
            Return Me.nVALAFECTO_HFieldSpecified
        End Get
        Set(ByVal value As Boolean)
            Me.nVALAFECTO_HFieldSpecified = value
        End Set
    End Property
    
    Public Property NVALAFEC_EDAD_H() As Decimal
        Get
            Return Me.nVALAFEC_EDAD_HField
        End Get
        Set(ByVal value As Decimal)
            Me.nVALAFEC_EDAD_HField = value
        End Set
    End Property
    
    <System.Xml.Serialization.XmlIgnoreAttribute()>  _
    Public Property NVALAFEC_EDAD_HSpecified() As Boolean
        Get
            Return Me.nVALAFEC_EDAD_HFieldSpecified
        End Get
        Set(ByVal value As Boolean)
            Me.nVALAFEC_EDAD_HFieldSpecified = value
        End Set
    End Property
    
    Public Property NVALAFECTO_M() As Decimal
        Get
            Return Me.nVALAFECTO_MField
        End Get
        Set(ByVal value As Decimal)
            Me.nVALAFECTO_MField = value
        End Set
    End Property
    
    <System.Xml.Serialization.XmlIgnoreAttribute()>  _
    Public Property NVALAFECTO_MSpecified() As Boolean
        Get
            Return Me.nVALAFECTO_MFieldSpecified
        End Get
        Set(ByVal value As Boolean)
            Me.nVALAFECTO_MFieldSpecified = value
        End Set
    End Property
    
    Public Property NVALAFEC_EDAD_M() As Decimal
        Get
            Return Me.nVALAFEC_EDAD_MField
        End Get
        Set(ByVal value As Decimal)
            Me.nVALAFEC_EDAD_MField = value
        End Set
    End Property
    
    <System.Xml.Serialization.XmlIgnoreAttribute()>  _
    Public Property NVALAFEC_EDAD_MSpecified() As Boolean
        Get
            Return Me.nVALAFEC_EDAD_MFieldSpecified
        End Get
        Set(ByVal value As Boolean)
            Me.nVALAFEC_EDAD_MFieldSpecified = value
        End Set
    End Property
End Class

<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0"),  _
 System.SerializableAttribute(),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ComponentModel.DesignerCategoryAttribute("code"),  _
 System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=true)>  _
Public Class DEC_ANUAL_DE_CORREDORESD_MOD1_HORAS_TRABAJADAS_EJERCICIO
    
    Private tRIMESTREField As Date
    
    Private cLAVEField As String
    
    Private nCODMEDIOField As Short
    
    Private nVALHORAS_HField As Decimal
    
    Private nVALHORAS_HFieldSpecified As Boolean
    
    Private nVALHORAS_MField As Decimal
    
    Private nVALHORAS_MFieldSpecified As Boolean
    
    Private nVALAFECTO_HField As Decimal
    
    Private nVALAFECTO_HFieldSpecified As Boolean
    
    Private nVALAFECTO_MField As Decimal
    
    Private nVALAFECTO_MFieldSpecified As Boolean
    
    Private nVALNOAFECTO_HField As Decimal
    
    Private nVALNOAFECTO_HFieldSpecified As Boolean
    
    Private nVALNOAFECTO_MField As Decimal
    
    Private nVALNOAFECTO_MFieldSpecified As Boolean
    
    Public Property TRIMESTRE() As Date
        Get
            Return Me.tRIMESTREField
        End Get
        Set(ByVal value As Date)
            Me.tRIMESTREField = value
        End Set
    End Property
    
    Public Property CLAVE() As String
        Get
            Return Me.cLAVEField
        End Get
        Set(ByVal value As String)
            Me.cLAVEField = value
        End Set
    End Property
    
    Public Property NCODMEDIO() As Short
        Get
            Return Me.nCODMEDIOField
        End Get
        Set(ByVal value As Short)
            Me.nCODMEDIOField = value
        End Set
    End Property
    
    Public Property NVALHORAS_H() As Decimal
        Get
            Return Me.nVALHORAS_HField
        End Get
        Set(ByVal value As Decimal)
            Me.nVALHORAS_HField = value
        End Set
    End Property
    
    <System.Xml.Serialization.XmlIgnoreAttribute()>  _
    Public Property NVALHORAS_HSpecified() As Boolean
        Get
            Return Me.nVALHORAS_HFieldSpecified
        End Get
        Set(ByVal value As Boolean)
            Me.nVALHORAS_HFieldSpecified = value
        End Set
    End Property
    
    Public Property NVALHORAS_M() As Decimal
        Get
            Return Me.nVALHORAS_MField
        End Get
        Set(ByVal value As Decimal)
            Me.nVALHORAS_MField = value
        End Set
    End Property
    
    <System.Xml.Serialization.XmlIgnoreAttribute()>  _
    Public Property NVALHORAS_MSpecified() As Boolean
        Get
            Return Me.nVALHORAS_MFieldSpecified
        End Get
        Set(ByVal value As Boolean)
            Me.nVALHORAS_MFieldSpecified = value
        End Set
    End Property
    
    Public Property NVALAFECTO_H() As Decimal
        Get
            Return Me.nVALAFECTO_HField
        End Get
        Set(ByVal value As Decimal)
            Me.nVALAFECTO_HField = value
        End Set
    End Property
    
    <System.Xml.Serialization.XmlIgnoreAttribute()>  _
    Public Property NVALAFECTO_HSpecified() As Boolean
        Get
            Return Me.nVALAFECTO_HFieldSpecified
        End Get
        Set(ByVal value As Boolean)
            Me.nVALAFECTO_HFieldSpecified = value
        End Set
    End Property
    
    Public Property NVALAFECTO_M() As Decimal
        Get
            Return Me.nVALAFECTO_MField
        End Get
        Set(ByVal value As Decimal)
            Me.nVALAFECTO_MField = value
        End Set
    End Property
    
    <System.Xml.Serialization.XmlIgnoreAttribute()>  _
    Public Property NVALAFECTO_MSpecified() As Boolean
        Get
            Return Me.nVALAFECTO_MFieldSpecified
        End Get
        Set(ByVal value As Boolean)
            Me.nVALAFECTO_MFieldSpecified = value
        End Set
    End Property
    
    Public Property NVALNOAFECTO_H() As Decimal
        Get
            Return Me.nVALNOAFECTO_HField
        End Get
        Set(ByVal value As Decimal)
            Me.nVALNOAFECTO_HField = value
        End Set
    End Property
    
    <System.Xml.Serialization.XmlIgnoreAttribute()>  _
    Public Property NVALNOAFECTO_HSpecified() As Boolean
        Get
            Return Me.nVALNOAFECTO_HFieldSpecified
        End Get
        Set(ByVal value As Boolean)
            Me.nVALNOAFECTO_HFieldSpecified = value
        End Set
    End Property
    
    Public Property NVALNOAFECTO_M() As Decimal
        Get
            Return Me.nVALNOAFECTO_MField
        End Get
        Set(ByVal value As Decimal)
            Me.nVALNOAFECTO_MField = value
        End Set
    End Property
    
    <System.Xml.Serialization.XmlIgnoreAttribute()>  _
    Public Property NVALNOAFECTO_MSpecified() As Boolean
        Get
            Return Me.nVALNOAFECTO_MFieldSpecified
        End Get
        Set(ByVal value As Boolean)
            Me.nVALNOAFECTO_MFieldSpecified = value
        End Set
    End Property
End Class

<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0"),  _
 System.SerializableAttribute(),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ComponentModel.DesignerCategoryAttribute("code"),  _
 System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=true)>  _
Public Class DEC_ANUAL_DE_CORREDORESD_MOD12_ACTIVIDAD_EXTERNALIZADA
    
    Private tRIMESTREField As Date
    
    Private cLAVEField As String
    
    Private nCODACTEXTField As String
    
    Private nVALPREST_PFField As Boolean
    
    Private nVALPREST_PFFieldSpecified As Boolean
    
    Private nVALPREST_PJField As Boolean
    
    Private nVALPREST_PJFieldSpecified As Boolean
    
    Private sDESPRESTADORField As String
    
    Private nVALAFECTO_HField As Decimal
    
    Private nVALAFECTO_HFieldSpecified As Boolean
    
    Private nVALAFECTO_MField As Decimal
    
    Private nVALAFECTO_MFieldSpecified As Boolean
    
    Private dRCFECINIField As Date
    
    Private dRCFECFINField As Date
    
    Private dRCFECFINFieldSpecified As Boolean
    
    Private sDESRESMEDField As String
    
    Public Property TRIMESTRE() As Date
        Get
            Return Me.tRIMESTREField
        End Get
        Set(ByVal value As Date)
            Me.tRIMESTREField = value
        End Set
    End Property
    
    Public Property CLAVE() As String
        Get
            Return Me.cLAVEField
        End Get
        Set(ByVal value As String)
            Me.cLAVEField = value
        End Set
    End Property
    
    Public Property NCODACTEXT() As String
        Get
            Return Me.nCODACTEXTField
        End Get
        Set(ByVal value As String)
            Me.nCODACTEXTField = value
        End Set
    End Property
    
    Public Property NVALPREST_PF() As Boolean
        Get
            Return Me.nVALPREST_PFField
        End Get
        Set(ByVal value As Boolean)
            Me.nVALPREST_PFField = value
        End Set
    End Property
    
    <System.Xml.Serialization.XmlIgnoreAttribute()>  _
    Public Property NVALPREST_PFSpecified() As Boolean
        Get
            Return Me.nVALPREST_PFFieldSpecified
        End Get
        Set(ByVal value As Boolean)
            Me.nVALPREST_PFFieldSpecified = value
        End Set
    End Property
    
    Public Property NVALPREST_PJ() As Boolean
        Get
            Return Me.nVALPREST_PJField
        End Get
        Set(ByVal value As Boolean)
            Me.nVALPREST_PJField = value
        End Set
    End Property
    
    <System.Xml.Serialization.XmlIgnoreAttribute()>  _
    Public Property NVALPREST_PJSpecified() As Boolean
        Get
            Return Me.nVALPREST_PJFieldSpecified
        End Get
        Set(ByVal value As Boolean)
            Me.nVALPREST_PJFieldSpecified = value
        End Set
    End Property
    
    Public Property SDESPRESTADOR() As String
        Get
            Return Me.sDESPRESTADORField
        End Get
        Set(ByVal value As String)
            Me.sDESPRESTADORField = value
        End Set
    End Property
    
    Public Property NVALAFECTO_H() As Decimal
        Get
            Return Me.nVALAFECTO_HField
        End Get
        Set(ByVal value As Decimal)
            Me.nVALAFECTO_HField = value
        End Set
    End Property
    
    <System.Xml.Serialization.XmlIgnoreAttribute()>  _
    Public Property NVALAFECTO_HSpecified() As Boolean
        Get
            Return Me.nVALAFECTO_HFieldSpecified
        End Get
        Set(ByVal value As Boolean)
            Me.nVALAFECTO_HFieldSpecified = value
        End Set
    End Property
    
    Public Property NVALAFECTO_M() As Decimal
        Get
            Return Me.nVALAFECTO_MField
        End Get
        Set(ByVal value As Decimal)
            Me.nVALAFECTO_MField = value
        End Set
    End Property
    
    <System.Xml.Serialization.XmlIgnoreAttribute()>  _
    Public Property NVALAFECTO_MSpecified() As Boolean
        Get
            Return Me.nVALAFECTO_MFieldSpecified
        End Get
        Set(ByVal value As Boolean)
            Me.nVALAFECTO_MFieldSpecified = value
        End Set
    End Property
    
    Public Property DRCFECINI() As Date
        Get
            Return Me.dRCFECINIField
        End Get
        Set(ByVal value As Date)
            Me.dRCFECINIField = value
        End Set
    End Property
    
    Public Property DRCFECFIN() As Date
        Get
            Return Me.dRCFECFINField
        End Get
        Set(ByVal value As Date)
            Me.dRCFECFINField = value
        End Set
    End Property
    
    <System.Xml.Serialization.XmlIgnoreAttribute()>  _
    Public Property DRCFECFINSpecified() As Boolean
        Get
            Return Me.dRCFECFINFieldSpecified
        End Get
        Set(ByVal value As Boolean)
            Me.dRCFECFINFieldSpecified = value
        End Set
    End Property
    
    Public Property SDESRESMED() As String
        Get
            Return Me.sDESRESMEDField
        End Get
        Set(ByVal value As String)
            Me.sDESRESMEDField = value
        End Set
    End Property
End Class
