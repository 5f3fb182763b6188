Option Strict Off
Option Explicit On

Imports System.Xml.Serialization

<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0"),  _
 System.SerializableAttribute(),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ComponentModel.DesignerCategoryAttribute("code"),  _
 System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=true)>  _
Public Class DEC_ANUAL_DE_CORREDORESD_MOD32_CUENTA_PERDIDASYGANANCIAS

    Private tRIMESTREField As Date

    Private cLAVEField As String

    Private nVALCPG01Field As Decimal

    Private nVALCPG01FieldSpecified As Boolean

    Private nVALCPG02Field As Decimal

    Private nVALCPG02FieldSpecified As Boolean

    Private nVALCPG03Field As Decimal

    Private nVALCPG03FieldSpecified As Boolean

    Private nVALCPG04Field As Decimal

    Private nVALCPG04FieldSpecified As Boolean

    Private nVALCPG05Field As Decimal

    Private nVALCPG05FieldSpecified As Boolean

    Private nVALCPG06Field As Decimal

    Private nVALCPG06FieldSpecified As Boolean

    Private nVALCPG07Field As Decimal

    Private nVALCPG07FieldSpecified As Boolean

    Private nVALCPG08Field As Decimal

    Private nVALCPG08FieldSpecified As Boolean

    Private nVALCPG09Field As Decimal

    Private nVALCPG09FieldSpecified As Boolean

    Private nVALCPG10Field As Decimal

    Private nVALCPG10FieldSpecified As Boolean

    Private nVALCPG11Field As Decimal

    Private nVALCPG11FieldSpecified As Boolean

    Private nVALCPG12Field As Decimal

    Private nVALCPG12FieldSpecified As Boolean

    Private nVALCPG13Field As Decimal

    Private nVALCPG13FieldSpecified As Boolean

    Private nVALCPG14Field As Decimal

    Private nVALCPG14FieldSpecified As Boolean

    Private nVALCPG15Field As Decimal

    Private nVALCPG15FieldSpecified As Boolean

    Private nVALCPG16Field As Decimal

    Private nVALCPG16FieldSpecified As Boolean

    Private nVALCPG17Field As Decimal

    Private nVALCPG17FieldSpecified As Boolean

    Private nVALCPG18Field As Decimal

    Private nVALCPG18FieldSpecified As Boolean

    Private nVALCPG19Field As Decimal

    Private nVALCPG19FieldSpecified As Boolean

    Private nVALCPG20Field As Decimal

    Private nVALCPG20FieldSpecified As Boolean

    Private nVALCPG21Field As Decimal

    Private nVALCPG21FieldSpecified As Boolean

    Private nVALCPG22Field As Decimal

    Private nVALCPG22FieldSpecified As Boolean

    Private nVALCPG23Field As Decimal

    Private nVALCPG23FieldSpecified As Boolean

    Private nVALCPG23AField As Decimal

    Private nVALCPG23AFieldSpecified As Boolean

    Private nVALCPG23BField As Decimal

    Private nVALCPG23BFieldSpecified As Boolean

    Private nVALCPG24Field As Decimal

    Private nVALCPG24FieldSpecified As Boolean

    Private nVALCPG24AField As Decimal

    Private nVALCPG24AFieldSpecified As Boolean

    Private nVALCPG24BField As Decimal

    Private nVALCPG24BFieldSpecified As Boolean

    Private nVALCPG25Field As Decimal

    Private nVALCPG25FieldSpecified As Boolean

    Private nVALCPG26Field As Decimal

    Private nVALCPG26FieldSpecified As Boolean

    Private nVALCPG27Field As Decimal

    Private nVALCPG27FieldSpecified As Boolean

    Private nVALCPG28Field As Decimal

    Private nVALCPG28FieldSpecified As Boolean

    Private nVALCPG29Field As Decimal

    Private nVALCPG29FieldSpecified As Boolean

    Private nVALCPG30Field As Decimal

    Private nVALCPG30FieldSpecified As Boolean

    Private nVALCPG31Field As Decimal

    Private nVALCPG31FieldSpecified As Boolean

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

    Public Property NVALCPG01() As Decimal
        Get
            Return Me.nVALCPG01Field
        End Get
        Set
            Me.nVALCPG01Field = value
        End Set
    End Property

    <System.Xml.Serialization.XmlIgnoreAttribute()>  _
    Public Property NVALCPG01Specified() As Boolean
        Get
            Return Me.nVALCPG01FieldSpecified
        End Get
        Set
            Me.nVALCPG01FieldSpecified = value
        End Set
    End Property

    Public Property NVALCPG02() As Decimal
        Get
            Return Me.nVALCPG02Field
        End Get
        Set
            Me.nVALCPG02Field = value
        End Set
    End Property

    <System.Xml.Serialization.XmlIgnoreAttribute()>  _
    Public Property NVALCPG02Specified() As Boolean
        Get
            Return Me.nVALCPG02FieldSpecified
        End Get
        Set
            Me.nVALCPG02FieldSpecified = value
        End Set
    End Property

    Public Property NVALCPG03() As Decimal
        Get
            Return Me.nVALCPG03Field
        End Get
        Set
            Me.nVALCPG03Field = value
        End Set
    End Property

    <System.Xml.Serialization.XmlIgnoreAttribute()>  _
    Public Property NVALCPG03Specified() As Boolean
        Get
            Return Me.nVALCPG03FieldSpecified
        End Get
        Set
            Me.nVALCPG03FieldSpecified = value
        End Set
    End Property

    Public Property NVALCPG04() As Decimal
        Get
            Return Me.nVALCPG04Field
        End Get
        Set
            Me.nVALCPG04Field = value
        End Set
    End Property

    <System.Xml.Serialization.XmlIgnoreAttribute()>  _
    Public Property NVALCPG04Specified() As Boolean
        Get
            Return Me.nVALCPG04FieldSpecified
        End Get
        Set
            Me.nVALCPG04FieldSpecified = value
        End Set
    End Property

    Public Property NVALCPG05() As Decimal
        Get
            Return Me.nVALCPG05Field
        End Get
        Set
            Me.nVALCPG05Field = value
        End Set
    End Property

    <System.Xml.Serialization.XmlIgnoreAttribute()>  _
    Public Property NVALCPG05Specified() As Boolean
        Get
            Return Me.nVALCPG05FieldSpecified
        End Get
        Set
            Me.nVALCPG05FieldSpecified = value
        End Set
    End Property

    Public Property NVALCPG06() As Decimal
        Get
            Return Me.nVALCPG06Field
        End Get
        Set
            Me.nVALCPG06Field = value
        End Set
    End Property

    <System.Xml.Serialization.XmlIgnoreAttribute()>  _
    Public Property NVALCPG06Specified() As Boolean
        Get
            Return Me.nVALCPG06FieldSpecified
        End Get
        Set
            Me.nVALCPG06FieldSpecified = value
        End Set
    End Property

    Public Property NVALCPG07() As Decimal
        Get
            Return Me.nVALCPG07Field
        End Get
        Set
            Me.nVALCPG07Field = value
        End Set
    End Property

    <System.Xml.Serialization.XmlIgnoreAttribute()>  _
    Public Property NVALCPG07Specified() As Boolean
        Get
            Return Me.nVALCPG07FieldSpecified
        End Get
        Set
            Me.nVALCPG07FieldSpecified = value
        End Set
    End Property

    Public Property NVALCPG08() As Decimal
        Get
            Return Me.nVALCPG08Field
        End Get
        Set
            Me.nVALCPG08Field = value
        End Set
    End Property

    <System.Xml.Serialization.XmlIgnoreAttribute()>  _
    Public Property NVALCPG08Specified() As Boolean
        Get
            Return Me.nVALCPG08FieldSpecified
        End Get
        Set
            Me.nVALCPG08FieldSpecified = value
        End Set
    End Property

    Public Property NVALCPG09() As Decimal
        Get
            Return Me.nVALCPG09Field
        End Get
        Set
            Me.nVALCPG09Field = value
        End Set
    End Property

    <System.Xml.Serialization.XmlIgnoreAttribute()>  _
    Public Property NVALCPG09Specified() As Boolean
        Get
            Return Me.nVALCPG09FieldSpecified
        End Get
        Set
            Me.nVALCPG09FieldSpecified = value
        End Set
    End Property

    Public Property NVALCPG10() As Decimal
        Get
            Return Me.nVALCPG10Field
        End Get
        Set
            Me.nVALCPG10Field = value
        End Set
    End Property

    <System.Xml.Serialization.XmlIgnoreAttribute()>  _
    Public Property NVALCPG10Specified() As Boolean
        Get
            Return Me.nVALCPG10FieldSpecified
        End Get
        Set
            Me.nVALCPG10FieldSpecified = value
        End Set
    End Property

    Public Property NVALCPG11() As Decimal
        Get
            Return Me.nVALCPG11Field
        End Get
        Set
            Me.nVALCPG11Field = value
        End Set
    End Property

    <System.Xml.Serialization.XmlIgnoreAttribute()>  _
    Public Property NVALCPG11Specified() As Boolean
        Get
            Return Me.nVALCPG11FieldSpecified
        End Get
        Set
            Me.nVALCPG11FieldSpecified = value
        End Set
    End Property

    Public Property NVALCPG12() As Decimal
        Get
            Return Me.nVALCPG12Field
        End Get
        Set
            Me.nVALCPG12Field = value
        End Set
    End Property

    <System.Xml.Serialization.XmlIgnoreAttribute()>  _
    Public Property NVALCPG12Specified() As Boolean
        Get
            Return Me.nVALCPG12FieldSpecified
        End Get
        Set
            Me.nVALCPG12FieldSpecified = value
        End Set
    End Property

    Public Property NVALCPG13() As Decimal
        Get
            Return Me.nVALCPG13Field
        End Get
        Set
            Me.nVALCPG13Field = value
        End Set
    End Property

    <System.Xml.Serialization.XmlIgnoreAttribute()>  _
    Public Property NVALCPG13Specified() As Boolean
        Get
            Return Me.nVALCPG13FieldSpecified
        End Get
        Set
            Me.nVALCPG13FieldSpecified = value
        End Set
    End Property

    Public Property NVALCPG14() As Decimal
        Get
            Return Me.nVALCPG14Field
        End Get
        Set
            Me.nVALCPG14Field = value
        End Set
    End Property

    <System.Xml.Serialization.XmlIgnoreAttribute()>  _
    Public Property NVALCPG14Specified() As Boolean
        Get
            Return Me.nVALCPG14FieldSpecified
        End Get
        Set
            Me.nVALCPG14FieldSpecified = value
        End Set
    End Property

    Public Property NVALCPG15() As Decimal
        Get
            Return Me.nVALCPG15Field
        End Get
        Set
            Me.nVALCPG15Field = value
        End Set
    End Property

    <System.Xml.Serialization.XmlIgnoreAttribute()>  _
    Public Property NVALCPG15Specified() As Boolean
        Get
            Return Me.nVALCPG15FieldSpecified
        End Get
        Set
            Me.nVALCPG15FieldSpecified = value
        End Set
    End Property

    Public Property NVALCPG16() As Decimal
        Get
            Return Me.nVALCPG16Field
        End Get
        Set
            Me.nVALCPG16Field = value
        End Set
    End Property

    <System.Xml.Serialization.XmlIgnoreAttribute()>  _
    Public Property NVALCPG16Specified() As Boolean
        Get
            Return Me.nVALCPG16FieldSpecified
        End Get
        Set
            Me.nVALCPG16FieldSpecified = value
        End Set
    End Property

    Public Property NVALCPG17() As Decimal
        Get
            Return Me.nVALCPG17Field
        End Get
        Set
            Me.nVALCPG17Field = value
        End Set
    End Property

    <System.Xml.Serialization.XmlIgnoreAttribute()>  _
    Public Property NVALCPG17Specified() As Boolean
        Get
            Return Me.nVALCPG17FieldSpecified
        End Get
        Set
            Me.nVALCPG17FieldSpecified = value
        End Set
    End Property

    Public Property NVALCPG18() As Decimal
        Get
            Return Me.nVALCPG18Field
        End Get
        Set
            Me.nVALCPG18Field = value
        End Set
    End Property

    <System.Xml.Serialization.XmlIgnoreAttribute()>  _
    Public Property NVALCPG18Specified() As Boolean
        Get
            Return Me.nVALCPG18FieldSpecified
        End Get
        Set
            Me.nVALCPG18FieldSpecified = value
        End Set
    End Property

    Public Property NVALCPG19() As Decimal
        Get
            Return Me.nVALCPG19Field
        End Get
        Set
            Me.nVALCPG19Field = value
        End Set
    End Property

    <System.Xml.Serialization.XmlIgnoreAttribute()>  _
    Public Property NVALCPG19Specified() As Boolean
        Get
            Return Me.nVALCPG19FieldSpecified
        End Get
        Set
            Me.nVALCPG19FieldSpecified = value
        End Set
    End Property

    Public Property NVALCPG20() As Decimal
        Get
            Return Me.nVALCPG20Field
        End Get
        Set
            Me.nVALCPG20Field = value
        End Set
    End Property

    <System.Xml.Serialization.XmlIgnoreAttribute()>  _
    Public Property NVALCPG20Specified() As Boolean
        Get
            Return Me.nVALCPG20FieldSpecified
        End Get
        Set
            Me.nVALCPG20FieldSpecified = value
        End Set
    End Property

    Public Property NVALCPG21() As Decimal
        Get
            Return Me.nVALCPG21Field
        End Get
        Set
            Me.nVALCPG21Field = value
        End Set
    End Property

    <System.Xml.Serialization.XmlIgnoreAttribute()>  _
    Public Property NVALCPG21Specified() As Boolean
        Get
            Return Me.nVALCPG21FieldSpecified
        End Get
        Set
            Me.nVALCPG21FieldSpecified = value
        End Set
    End Property

    Public Property NVALCPG22() As Decimal
        Get
            Return Me.nVALCPG22Field
        End Get
        Set
            Me.nVALCPG22Field = value
        End Set
    End Property

    <System.Xml.Serialization.XmlIgnoreAttribute()>  _
    Public Property NVALCPG22Specified() As Boolean
        Get
            Return Me.nVALCPG22FieldSpecified
        End Get
        Set
            Me.nVALCPG22FieldSpecified = value
        End Set
    End Property

    Public Property NVALCPG23() As Decimal
        Get
            Return Me.nVALCPG23Field
        End Get
        Set
            Me.nVALCPG23Field = value
        End Set
    End Property

    <System.Xml.Serialization.XmlIgnoreAttribute()>  _
    Public Property NVALCPG23Specified() As Boolean
        Get
            Return Me.nVALCPG23FieldSpecified
        End Get
        Set
            Me.nVALCPG23FieldSpecified = value
        End Set
    End Property

    Public Property NVALCPG23A() As Decimal
        Get
            Return Me.nVALCPG23AField
        End Get
        Set
            Me.nVALCPG23AField = value
        End Set
    End Property

    <System.Xml.Serialization.XmlIgnoreAttribute()>  _
    Public Property NVALCPG23ASpecified() As Boolean
        Get
            Return Me.nVALCPG23AFieldSpecified
        End Get
        Set
            Me.nVALCPG23AFieldSpecified = value
        End Set
    End Property

    Public Property NVALCPG23B() As Decimal
        Get
            Return Me.nVALCPG23BField
        End Get
        Set
            Me.nVALCPG23BField = value
        End Set
    End Property

    <System.Xml.Serialization.XmlIgnoreAttribute()>  _
    Public Property NVALCPG23BSpecified() As Boolean
        Get
            Return Me.nVALCPG23BFieldSpecified
        End Get
        Set
            Me.nVALCPG23BFieldSpecified = value
        End Set
    End Property

    Public Property NVALCPG24() As Decimal
        Get
            Return Me.nVALCPG24Field
        End Get
        Set
            Me.nVALCPG24Field = value
        End Set
    End Property

    <System.Xml.Serialization.XmlIgnoreAttribute()>  _
    Public Property NVALCPG24Specified() As Boolean
        Get
            Return Me.nVALCPG24FieldSpecified
        End Get
        Set
            Me.nVALCPG24FieldSpecified = value
        End Set
    End Property

    Public Property NVALCPG24A() As Decimal
        Get
            Return Me.nVALCPG24AField
        End Get
        Set
            Me.nVALCPG24AField = value
        End Set
    End Property

    <System.Xml.Serialization.XmlIgnoreAttribute()>  _
    Public Property NVALCPG24ASpecified() As Boolean
        Get
            Return Me.nVALCPG24AFieldSpecified
        End Get
        Set
            Me.nVALCPG24AFieldSpecified = value
        End Set
    End Property

    Public Property NVALCPG24B() As Decimal
        Get
            Return Me.nVALCPG24BField
        End Get
        Set
            Me.nVALCPG24BField = value
        End Set
    End Property

    <System.Xml.Serialization.XmlIgnoreAttribute()>  _
    Public Property NVALCPG24BSpecified() As Boolean
        Get
            Return Me.nVALCPG24BFieldSpecified
        End Get
        Set
            Me.nVALCPG24BFieldSpecified = value
        End Set
    End Property

    Public Property NVALCPG25() As Decimal
        Get
            Return Me.nVALCPG25Field
        End Get
        Set
            Me.nVALCPG25Field = value
        End Set
    End Property

    <System.Xml.Serialization.XmlIgnoreAttribute()>  _
    Public Property NVALCPG25Specified() As Boolean
        Get
            Return Me.nVALCPG25FieldSpecified
        End Get
        Set
            Me.nVALCPG25FieldSpecified = value
        End Set
    End Property

    Public Property NVALCPG26() As Decimal
        Get
            Return Me.nVALCPG26Field
        End Get
        Set
            Me.nVALCPG26Field = value
        End Set
    End Property

    <System.Xml.Serialization.XmlIgnoreAttribute()>  _
    Public Property NVALCPG26Specified() As Boolean
        Get
            Return Me.nVALCPG26FieldSpecified
        End Get
        Set
            Me.nVALCPG26FieldSpecified = value
        End Set
    End Property

    Public Property NVALCPG27() As Decimal
        Get
            Return Me.nVALCPG27Field
        End Get
        Set
            Me.nVALCPG27Field = value
        End Set
    End Property

    <System.Xml.Serialization.XmlIgnoreAttribute()>  _
    Public Property NVALCPG27Specified() As Boolean
        Get
            Return Me.nVALCPG27FieldSpecified
        End Get
        Set
            Me.nVALCPG27FieldSpecified = value
        End Set
    End Property

    Public Property NVALCPG28() As Decimal
        Get
            Return Me.nVALCPG28Field
        End Get
        Set
            Me.nVALCPG28Field = value
        End Set
    End Property

    <System.Xml.Serialization.XmlIgnoreAttribute()>  _
    Public Property NVALCPG28Specified() As Boolean
        Get
            Return Me.nVALCPG28FieldSpecified
        End Get
        Set
            Me.nVALCPG28FieldSpecified = value
        End Set
    End Property

    Public Property NVALCPG29() As Decimal
        Get
            Return Me.nVALCPG29Field
        End Get
        Set
            Me.nVALCPG29Field = value
        End Set
    End Property

    <System.Xml.Serialization.XmlIgnoreAttribute()>  _
    Public Property NVALCPG29Specified() As Boolean
        Get
            Return Me.nVALCPG29FieldSpecified
        End Get
        Set
            Me.nVALCPG29FieldSpecified = value
        End Set
    End Property

    Public Property NVALCPG30() As Decimal
        Get
            Return Me.nVALCPG30Field
        End Get
        Set
            Me.nVALCPG30Field = value
        End Set
    End Property

    <System.Xml.Serialization.XmlIgnoreAttribute()>  _
    Public Property NVALCPG30Specified() As Boolean
        Get
            Return Me.nVALCPG30FieldSpecified
        End Get
        Set
            Me.nVALCPG30FieldSpecified = value
        End Set
    End Property

    Public Property NVALCPG31() As Decimal
        Get
            Return Me.nVALCPG31Field
        End Get
        Set
            Me.nVALCPG31Field = value
        End Set
    End Property

    <System.Xml.Serialization.XmlIgnoreAttribute()>  _
    Public Property NVALCPG31Specified() As Boolean
        Get
            Return Me.nVALCPG31FieldSpecified
        End Get
        Set
            Me.nVALCPG31FieldSpecified = value
        End Set
    End Property

End Class

<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0"),  _
 System.SerializableAttribute(),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ComponentModel.DesignerCategoryAttribute("code"),  _
 System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=true)>  _
Public Class DEC_ANUAL_DE_CORREDORESD_MOD33_ACTIVO

    Private tRIMESTREField As Date

    Private cLAVEField As String

    Private nVALACT01Field As Decimal

    Private nVALACT01FieldSpecified As Boolean

    Private nVALACT02Field As Decimal

    Private nVALACT02FieldSpecified As Boolean

    Private nVALACT03Field As Decimal

    Private nVALACT03FieldSpecified As Boolean

    Private nVALACT04Field As Decimal

    Private nVALACT04FieldSpecified As Boolean

    Private nVALACT05Field As Decimal

    Private nVALACT05FieldSpecified As Boolean

    Private nVALACT06Field As Decimal

    Private nVALACT06FieldSpecified As Boolean

    Private nVALACT07Field As Decimal

    Private nVALACT07FieldSpecified As Boolean

    Private nVALACT08Field As Decimal

    Private nVALACT08FieldSpecified As Boolean

    Private nVALACT09Field As Decimal

    Private nVALACT09FieldSpecified As Boolean

    Private nVALACT10Field As Decimal

    Private nVALACT10FieldSpecified As Boolean

    Private nVALACT11Field As Decimal

    Private nVALACT11FieldSpecified As Boolean

    Private nVALACT12Field As Decimal

    Private nVALACT12FieldSpecified As Boolean

    Private nVALACT13Field As Decimal

    Private nVALACT13FieldSpecified As Boolean

    Private nVALACT14Field As Decimal

    Private nVALACT14FieldSpecified As Boolean

    Private nVALACT15Field As Decimal

    Private nVALACT15FieldSpecified As Boolean

    Private nVALACT16Field As Decimal

    Private nVALACT16FieldSpecified As Boolean

    Private nVALACT17Field As Decimal

    Private nVALACT17FieldSpecified As Boolean

    Private nVALACT18Field As Decimal

    Private nVALACT18FieldSpecified As Boolean

    Private nVALACT19Field As Decimal

    Private nVALACT19FieldSpecified As Boolean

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

    Public Property NVALACT01() As Decimal
        Get
            Return Me.nVALACT01Field
        End Get
        Set
            Me.nVALACT01Field = value
        End Set
    End Property

    <System.Xml.Serialization.XmlIgnoreAttribute()>  _
    Public Property NVALACT01Specified() As Boolean
        Get
            Return Me.nVALACT01FieldSpecified
        End Get
        Set
            Me.nVALACT01FieldSpecified = value
        End Set
    End Property

    Public Property NVALACT02() As Decimal
        Get
            Return Me.nVALACT02Field
        End Get
        Set
            Me.nVALACT02Field = value
        End Set
    End Property

    <System.Xml.Serialization.XmlIgnoreAttribute()>  _
    Public Property NVALACT02Specified() As Boolean
        Get
            Return Me.nVALACT02FieldSpecified
        End Get
        Set
            Me.nVALACT02FieldSpecified = value
        End Set
    End Property

    Public Property NVALACT03() As Decimal
        Get
            Return Me.nVALACT03Field
        End Get
        Set
            Me.nVALACT03Field = value
        End Set
    End Property

    <System.Xml.Serialization.XmlIgnoreAttribute()>  _
    Public Property NVALACT03Specified() As Boolean
        Get
            Return Me.nVALACT03FieldSpecified
        End Get
        Set
            Me.nVALACT03FieldSpecified = value
        End Set
    End Property

    Public Property NVALACT04() As Decimal
        Get
            Return Me.nVALACT04Field
        End Get
        Set
            Me.nVALACT04Field = value
        End Set
    End Property

    <System.Xml.Serialization.XmlIgnoreAttribute()>  _
    Public Property NVALACT04Specified() As Boolean
        Get
            Return Me.nVALACT04FieldSpecified
        End Get
        Set
            Me.nVALACT04FieldSpecified = value
        End Set
    End Property

    Public Property NVALACT05() As Decimal
        Get
            Return Me.nVALACT05Field
        End Get
        Set
            Me.nVALACT05Field = value
        End Set
    End Property

    <System.Xml.Serialization.XmlIgnoreAttribute()>  _
    Public Property NVALACT05Specified() As Boolean
        Get
            Return Me.nVALACT05FieldSpecified
        End Get
        Set
            Me.nVALACT05FieldSpecified = value
        End Set
    End Property

    Public Property NVALACT06() As Decimal
        Get
            Return Me.nVALACT06Field
        End Get
        Set
            Me.nVALACT06Field = value
        End Set
    End Property

    <System.Xml.Serialization.XmlIgnoreAttribute()>  _
    Public Property NVALACT06Specified() As Boolean
        Get
            Return Me.nVALACT06FieldSpecified
        End Get
        Set
            Me.nVALACT06FieldSpecified = value
        End Set
    End Property

    Public Property NVALACT07() As Decimal
        Get
            Return Me.nVALACT07Field
        End Get
        Set
            Me.nVALACT07Field = value
        End Set
    End Property

    <System.Xml.Serialization.XmlIgnoreAttribute()>  _
    Public Property NVALACT07Specified() As Boolean
        Get
            Return Me.nVALACT07FieldSpecified
        End Get
        Set
            Me.nVALACT07FieldSpecified = value
        End Set
    End Property

    Public Property NVALACT08() As Decimal
        Get
            Return Me.nVALACT08Field
        End Get
        Set
            Me.nVALACT08Field = value
        End Set
    End Property

    <System.Xml.Serialization.XmlIgnoreAttribute()>  _
    Public Property NVALACT08Specified() As Boolean
        Get
            Return Me.nVALACT08FieldSpecified
        End Get
        Set
            Me.nVALACT08FieldSpecified = value
        End Set
    End Property

    Public Property NVALACT09() As Decimal
        Get
            Return Me.nVALACT09Field
        End Get
        Set
            Me.nVALACT09Field = value
        End Set
    End Property

    <System.Xml.Serialization.XmlIgnoreAttribute()>  _
    Public Property NVALACT09Specified() As Boolean
        Get
            Return Me.nVALACT09FieldSpecified
        End Get
        Set
            Me.nVALACT09FieldSpecified = value
        End Set
    End Property

    Public Property NVALACT10() As Decimal
        Get
            Return Me.nVALACT10Field
        End Get
        Set
            Me.nVALACT10Field = value
        End Set
    End Property

    <System.Xml.Serialization.XmlIgnoreAttribute()>  _
    Public Property NVALACT10Specified() As Boolean
        Get
            Return Me.nVALACT10FieldSpecified
        End Get
        Set
            Me.nVALACT10FieldSpecified = value
        End Set
    End Property

    Public Property NVALACT11() As Decimal
        Get
            Return Me.nVALACT11Field
        End Get
        Set
            Me.nVALACT11Field = value
        End Set
    End Property

    <System.Xml.Serialization.XmlIgnoreAttribute()>  _
    Public Property NVALACT11Specified() As Boolean
        Get
            Return Me.nVALACT11FieldSpecified
        End Get
        Set
            Me.nVALACT11FieldSpecified = value
        End Set
    End Property

    Public Property NVALACT12() As Decimal
        Get
            Return Me.nVALACT12Field
        End Get
        Set
            Me.nVALACT12Field = value
        End Set
    End Property

    <System.Xml.Serialization.XmlIgnoreAttribute()>  _
    Public Property NVALACT12Specified() As Boolean
        Get
            Return Me.nVALACT12FieldSpecified
        End Get
        Set
            Me.nVALACT12FieldSpecified = value
        End Set
    End Property

    Public Property NVALACT13() As Decimal
        Get
            Return Me.nVALACT13Field
        End Get
        Set
            Me.nVALACT13Field = value
        End Set
    End Property

    <System.Xml.Serialization.XmlIgnoreAttribute()>  _
    Public Property NVALACT13Specified() As Boolean
        Get
            Return Me.nVALACT13FieldSpecified
        End Get
        Set
            Me.nVALACT13FieldSpecified = value
        End Set
    End Property

    Public Property NVALACT14() As Decimal
        Get
            Return Me.nVALACT14Field
        End Get
        Set
            Me.nVALACT14Field = value
        End Set
    End Property

    <System.Xml.Serialization.XmlIgnoreAttribute()>  _
    Public Property NVALACT14Specified() As Boolean
        Get
            Return Me.nVALACT14FieldSpecified
        End Get
        Set
            Me.nVALACT14FieldSpecified = value
        End Set
    End Property

    Public Property NVALACT15() As Decimal
        Get
            Return Me.nVALACT15Field
        End Get
        Set
            Me.nVALACT15Field = value
        End Set
    End Property

    <System.Xml.Serialization.XmlIgnoreAttribute()>  _
    Public Property NVALACT15Specified() As Boolean
        Get
            Return Me.nVALACT15FieldSpecified
        End Get
        Set
            Me.nVALACT15FieldSpecified = value
        End Set
    End Property

    Public Property NVALACT16() As Decimal
        Get
            Return Me.nVALACT16Field
        End Get
        Set
            Me.nVALACT16Field = value
        End Set
    End Property

    <System.Xml.Serialization.XmlIgnoreAttribute()>  _
    Public Property NVALACT16Specified() As Boolean
        Get
            Return Me.nVALACT16FieldSpecified
        End Get
        Set
            Me.nVALACT16FieldSpecified = value
        End Set
    End Property

    Public Property NVALACT17() As Decimal
        Get
            Return Me.nVALACT17Field
        End Get
        Set
            Me.nVALACT17Field = value
        End Set
    End Property

    <System.Xml.Serialization.XmlIgnoreAttribute()>  _
    Public Property NVALACT17Specified() As Boolean
        Get
            Return Me.nVALACT17FieldSpecified
        End Get
        Set
            Me.nVALACT17FieldSpecified = value
        End Set
    End Property

    Public Property NVALACT18() As Decimal
        Get
            Return Me.nVALACT18Field
        End Get
        Set
            Me.nVALACT18Field = value
        End Set
    End Property

    <System.Xml.Serialization.XmlIgnoreAttribute()>  _
    Public Property NVALACT18Specified() As Boolean
        Get
            Return Me.nVALACT18FieldSpecified
        End Get
        Set
            Me.nVALACT18FieldSpecified = value
        End Set
    End Property

    Public Property NVALACT19() As Decimal
        Get
            Return Me.nVALACT19Field
        End Get
        Set
            Me.nVALACT19Field = value
        End Set
    End Property

    <System.Xml.Serialization.XmlIgnoreAttribute()>  _
    Public Property NVALACT19Specified() As Boolean
        Get
            Return Me.nVALACT19FieldSpecified
        End Get
        Set
            Me.nVALACT19FieldSpecified = value
        End Set
    End Property

End Class
