' Holds one flat record for XmlSerializer: a Date written as TRIMESTRE, a String written as CLAVE,
' and thirty-seven Decimal values NVALPAS01 through NVALPAS37, each written as a child element
' named after its property. Each Decimal has a Boolean NVALPASnnSpecified partner. The serializer
' reads that flag before writing the value and sets it when reading, so a value is written only
' when its flag is True, and a parsed document shows which elements were actually present. Every
' member only stores and returns a field, so callers must set each flag along with its value. The
' type is anonymous in its schema, so its own element name comes from the member of a containing
' type that holds it.
Imports System.CodeDom.Compiler
Imports System.ComponentModel
Imports System.Xml
Imports System.Xml.Serialization

'''<remarks/>
<System.SerializableAttribute(),
 System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0"),
 System.Diagnostics.DebuggerStepThroughAttribute(),
 System.ComponentModel.DesignerCategoryAttribute("code"),
 System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True)>
Public Class DEC_ANUAL_DE_CORREDORESD_MOD33_PASIVO

''' <summary>
''' A value type with no Specified partner, so a TRIMESTRE element is written on every
''' serialization. An instance whose date was never assigned writes DateTime.MinValue instead of
''' leaving the element out.
''' </summary>
Private tRIMESTREField As Date

''' <summary>
''' A reference type, so it needs no flag: while it is Nothing the serializer skips the CLAVE
''' element, and after reading a document without that element it stays Nothing.
''' </summary>
Private cLAVEField As String

''' <summary>
''' Decimal defaults to 0, so the stored number alone cannot tell an absent element from an explicit
''' zero. The flag declared next carries that difference, and every later numbered pair works the
''' same way.
''' </summary>
Private nVALPAS01Field As Decimal

''' <summary>
''' Starts False and changes only through NVALPAS01Specified, never as a side effect of assigning
''' NVALPAS01.
''' </summary>
Private nVALPAS01FieldSpecified As Boolean

Private nVALPAS02Field As Decimal

Private nVALPAS02FieldSpecified As Boolean

Private nVALPAS03Field As Decimal

Private nVALPAS03FieldSpecified As Boolean

Private nVALPAS04Field As Decimal

Private nVALPAS04FieldSpecified As Boolean

Private nVALPAS05Field As Decimal

Private nVALPAS05FieldSpecified As Boolean

Private nVALPAS06Field As Decimal

Private nVALPAS06FieldSpecified As Boolean

Private nVALPAS07Field As Decimal

Private nVALPAS07FieldSpecified As Boolean

Private nVALPAS08Field As Decimal

Private nVALPAS08FieldSpecified As Boolean

Private nVALPAS09Field As Decimal

Private nVALPAS09FieldSpecified As Boolean

Private nVALPAS10Field As Decimal

Private nVALPAS10FieldSpecified As Boolean

Private nVALPAS11Field As Decimal

Private nVALPAS11FieldSpecified As Boolean

Private nVALPAS12Field As Decimal

Private nVALPAS12FieldSpecified As Boolean

Private nVALPAS13Field As Decimal

Private nVALPAS13FieldSpecified As Boolean

Private nVALPAS14Field As Decimal

Private nVALPAS14FieldSpecified As Boolean

Private nVALPAS15Field As Decimal

Private nVALPAS15FieldSpecified As Boolean

Private nVALPAS16Field As Decimal

Private nVALPAS16FieldSpecified As Boolean

Private nVALPAS17Field As Decimal

Private nVALPAS17FieldSpecified As Boolean

Private nVALPAS18Field As Decimal

Private nVALPAS18FieldSpecified As Boolean

Private nVALPAS19Field As Decimal

Private nVALPAS19FieldSpecified As Boolean

Private nVALPAS20Field As Decimal

Private nVALPAS20FieldSpecified As Boolean

Private nVALPAS21Field As Decimal

Private nVALPAS21FieldSpecified As Boolean

Private nVALPAS22Field As Decimal

Private nVALPAS22FieldSpecified As Boolean

Private nVALPAS23Field As Decimal

Private nVALPAS23FieldSpecified As Boolean

Private nVALPAS24Field As Decimal

Private nVALPAS24FieldSpecified As Boolean

Private nVALPAS25Field As Decimal

Private nVALPAS25FieldSpecified As Boolean

Private nVALPAS26Field As Decimal

Private nVALPAS26FieldSpecified As Boolean

Private nVALPAS27Field As Decimal

Private nVALPAS27FieldSpecified As Boolean

Private nVALPAS28Field As Decimal

Private nVALPAS28FieldSpecified As Boolean

Private nVALPAS29Field As Decimal

Private nVALPAS29FieldSpecified As Boolean

Private nVALPAS30Field As Decimal

Private nVALPAS30FieldSpecified As Boolean

Private nVALPAS31Field As Decimal

Private nVALPAS31FieldSpecified As Boolean

Private nVALPAS32Field As Decimal

Private nVALPAS32FieldSpecified As Boolean

Private nVALPAS33Field As Decimal

Private nVALPAS33FieldSpecified As Boolean

Private nVALPAS34Field As Decimal

Private nVALPAS34FieldSpecified As Boolean

Private nVALPAS35Field As Decimal

Private nVALPAS35FieldSpecified As Boolean

Private nVALPAS36Field As Decimal

Private nVALPAS36FieldSpecified As Boolean

Private nVALPAS37Field As Decimal

''' <summary>
''' Last of the thirty-seven pairs. A thirty-eighth value needs a field, a flag and two properties
''' whose names match exactly, because the serializer pairs the flag with the value only by the name
''' pattern value-name plus Specified.
''' </summary>
Private nVALPAS37FieldSpecified As Boolean

Public Sub New()
    ' Leaves every field at its default: all flags False, all numbers 0, CLAVE Nothing and
    ' TRIMESTRE DateTime.MinValue. XmlSerializer needs this public parameterless constructor to
    ' create instances while reading.
    MyBase.New()
End Sub

'''<remarks/>
Public Property TRIMESTRE() As Date
    Get
        ' Returned as stored. The serializer writes it in xs:dateTime form, so any time-of-day
        ' part is written along with the date.
        Return Me.tRIMESTREField
    End Get
    Set(ByVal value As Date)
        ' No check is made that the value falls on any boundary; whatever instant is assigned is
        ' kept and written.
        Me.tRIMESTREField = value
    End Set
End Property

'''<remarks/>
Public Property CLAVE() As String
    Get
        ' Returns Nothing on a fresh instance, or after reading a document with no CLAVE element,
        ' so callers that compare or trim it must allow for Nothing.
        Return Me.cLAVEField
    End Get
    Set(ByVal value As String)
        ' Stored without trimming or length checks, so any constraint on CLAVE must be enforced by
        ' the caller.
        Me.cLAVEField = value
    End Set
End Property

'''<remarks/>
Public Property NVALPAS01() As Decimal
    Get
        ' After deserialization this returns 0 for an element that was absent, so read
        ' NVALPAS01Specified first to tell absence from a real zero.
        Return Me.nVALPAS01Field
    End Get
    Set(ByVal value As Decimal)
        ' Assigning does not touch the flag. NVALPAS01 = 12.5D on a fresh instance still leaves
        ' NVALPAS01Specified False, and 12.5 is not written until the flag is set True.
        Me.nVALPAS01Field = value
    End Set
End Property

'''<remarks/>
<System.Xml.Serialization.XmlIgnoreAttribute()>
Public Property NVALPAS01Specified() As Boolean
    Get
        ' XmlSerializer reads this getter, matched to NVALPAS01 by name, before writing that
        ' element; False skips the element entirely.
        Return Me.nVALPAS01FieldSpecified
    End Get
    Set(ByVal value As Boolean)
        ' The serializer calls this setter with True when it reads an NVALPAS01 element. Setting
        ' False after a value was assigned drops the element from output but keeps the stored
        ' number, which the NVALPAS01 getter still returns.
        Me.nVALPAS01FieldSpecified = value
    End Set
End Property

'''<remarks/>
Public Property NVALPAS02() As Decimal
    Get
        ' Decimal text is read and written with the invariant culture, so 1234.5 appears with a
        ' dot separator whatever the machine's regional settings are.
        Return Me.nVALPAS02Field
    End Get
    Set(ByVal value As Decimal)
        Me.nVALPAS02Field = value
    End Set
End Property

'''<remarks/>
<System.Xml.Serialization.XmlIgnoreAttribute()>
Public Property NVALPAS02Specified() As Boolean
    Get
        Return Me.nVALPAS02FieldSpecified
    End Get
    Set(ByVal value As Boolean)
        ' Setting this True on an instance whose NVALPAS02 was never assigned writes an element
        ' containing 0, and a reader cannot tell that from a deliberate zero.
        Me.nVALPAS02FieldSpecified = value
    End Set
End Property

'''<remarks/>
Public Property NVALPAS03() As Decimal
    Get
        Return Me.nVALPAS03Field
    End Get
    Set(ByVal value As Decimal)
        Me.nVALPAS03Field = value
    End Set
End Property

'''<remarks/>
<System.Xml.Serialization.XmlIgnoreAttribute()>
Public Property NVALPAS03Specified() As Boolean
    Get
        Return Me.nVALPAS03FieldSpecified
    End Get
    Set(ByVal value As Boolean)
        Me.nVALPAS03FieldSpecified = value
    End Set
End Property

'''<remarks/>
Public Property NVALPAS04() As Decimal
    Get
        Return Me.nVALPAS04Field
    End Get
    Set(ByVal value As Decimal)
        ' Negative and zero values are stored as given; no range or sign rule is applied to any
        ' numbered value.
        Me.nVALPAS04Field = value
    End Set
End Property

'''<remarks/>
<System.Xml.Serialization.XmlIgnoreAttribute()>
Public Property NVALPAS04Specified() As Boolean
    Get
        Return Me.nVALPAS04FieldSpecified
    End Get
    Set(ByVal value As Boolean)
        ' When one instance is reused for a second record, any flag still True from the first
        ' record causes that record's leftover value to be written, unless this flag and the other
        ' numbered flags are reset.
        Me.nVALPAS04FieldSpecified = value
    End Set
End Property

'''<remarks/>
Public Property NVALPAS05() As Decimal
    Get
        Return Me.nVALPAS05Field
    End Get
    Set(ByVal value As Decimal)
        Me.nVALPAS05Field = value
    End Set
End Property

'''<remarks/>
<System.Xml.Serialization.XmlIgnoreAttribute()>
Public Property NVALPAS05Specified() As Boolean
    Get
        Return Me.nVALPAS05FieldSpecified
    End Get
    Set(ByVal value As Boolean)
        Me.nVALPAS05FieldSpecified = value
    End Set
End Property

'''<remarks/>
Public Property NVALPAS06() As Decimal
    Get
        Return Me.nVALPAS06Field
    End Get
    Set(ByVal value As Decimal)
        ' While reading, element text that is not a valid decimal, including an empty element,
        ' makes XmlSerializer.Deserialize throw an InvalidOperationException instead of leaving 0
        ' here.
        Me.nVALPAS06Field = value
    End Set
End Property

'''<remarks/>
<System.Xml.Serialization.XmlIgnoreAttribute()>
Public Property NVALPAS06Specified() As Boolean
    Get
        Return Me.nVALPAS06FieldSpecified
    End Get
    Set(ByVal value As Boolean)
        Me.nVALPAS06FieldSpecified = value
    End Set
End Property

'''<remarks/>
Public Property NVALPAS07() As Decimal
    Get
        Return Me.nVALPAS07Field
    End Get
    Set(ByVal value As Decimal)
        ' Copying a record means copying each value together with its flag. Copying only NVALPAS07
        ' leaves the target's flag as it was, so the copied value may be dropped or an old one
        ' kept.
        Me.nVALPAS07Field = value
    End Set
End Property

'''<remarks/>
<System.Xml.Serialization.XmlIgnoreAttribute()>
Public Property NVALPAS07Specified() As Boolean
    Get
        Return Me.nVALPAS07FieldSpecified
    End Get
    Set(ByVal value As Boolean)
        Me.nVALPAS07FieldSpecified = value
    End Set
End Property

'''<remarks/>
Public Property NVALPAS08() As Decimal
    Get
        Return Me.nVALPAS08Field
    End Get
    Set(ByVal value As Decimal)
        Me.nVALPAS08Field = value
    End Set
End Property

'''<remarks/>
<System.Xml.Serialization.XmlIgnoreAttribute()>
Public Property NVALPAS08Specified() As Boolean
    Get
        Return Me.nVALPAS08FieldSpecified
    End Get
    Set(ByVal value As Boolean)
        Me.nVALPAS08FieldSpecified = value
    End Set
End Property

'''<remarks/>
Public Property NVALPAS09() As Decimal
    Get
        Return Me.nVALPAS09Field
    End Get
    Set(ByVal value As Decimal)
        Me.nVALPAS09Field = value
    End Set
End Property

'''<remarks/>
<System.Xml.Serialization.XmlIgnoreAttribute()>
Public Property NVALPAS09Specified() As Boolean
    Get
        Return Me.nVALPAS09FieldSpecified
    End Get
    Set(ByVal value As Boolean)
        Me.nVALPAS09FieldSpecified = value
    End Set
End Property

'''<remarks/>
Public Property NVALPAS10() As Decimal
    Get
        Return Me.nVALPAS10Field
    End Get
    Set(ByVal value As Decimal)
        ' Storing never rounds, so the scale the caller gives is kept: 100.00D keeps two decimal
        ' places, while 100D keeps none.
        Me.nVALPAS10Field = value
    End Set
End Property

'''<remarks/>
<System.Xml.Serialization.XmlIgnoreAttribute()>
Public Property NVALPAS10Specified() As Boolean
    Get
        Return Me.nVALPAS10FieldSpecified
    End Get
    Set(ByVal value As Boolean)
        Me.nVALPAS10FieldSpecified = value
    End Set
End Property

'''<remarks/>
Public Property NVALPAS11() As Decimal
    Get
        Return Me.nVALPAS11Field
    End Get
    Set(ByVal value As Decimal)
        Me.nVALPAS11Field = value
    End Set
End Property

'''<remarks/>
<System.Xml.Serialization.XmlIgnoreAttribute()>
Public Property NVALPAS11Specified() As Boolean
    Get
        Return Me.nVALPAS11FieldSpecified
    End Get
    Set(ByVal value As Boolean)
        Me.nVALPAS11FieldSpecified = value
    End Set
End Property

'''<remarks/>
Public Property NVALPAS12() As Decimal
    Get
        Return Me.nVALPAS12Field
    End Get
    Set(ByVal value As Decimal)
        Me.nVALPAS12Field = value
    End Set
End Property

'''<remarks/>
<System.Xml.Serialization.XmlIgnoreAttribute()>
Public Property NVALPAS12Specified() As Boolean
    Get
        Return Me.nVALPAS12FieldSpecified
    End Get
    Set(ByVal value As Boolean)
        Me.nVALPAS12FieldSpecified = value
    End Set
End Property

'''<remarks/>
Public Property NVALPAS13() As Decimal
    Get
        Return Me.nVALPAS13Field
    End Get
    Set(ByVal value As Decimal)
        ' While reading, elements are matched to properties by exact, case-sensitive name. An
        ' element spelled differently is not bound here, so this value stays 0 and its flag stays
        ' False.
        Me.nVALPAS13Field = value
    End Set
End Property

'''<remarks/>
<System.Xml.Serialization.XmlIgnoreAttribute()>
Public Property NVALPAS13Specified() As Boolean
    Get
        Return Me.nVALPAS13FieldSpecified
    End Get
    Set(ByVal value As Boolean)
        Me.nVALPAS13FieldSpecified = value
    End Set
End Property

'''<remarks/>
Public Property NVALPAS14() As Decimal
    Get
        Return Me.nVALPAS14Field
    End Get
    Set(ByVal value As Decimal)
        Me.nVALPAS14Field = value
    End Set
End Property

'''<remarks/>
<System.Xml.Serialization.XmlIgnoreAttribute()>
Public Property NVALPAS14Specified() As Boolean
    Get
        Return Me.nVALPAS14FieldSpecified
    End Get
    Set(ByVal value As Boolean)
        Me.nVALPAS14FieldSpecified = value
    End Set
End Property

'''<remarks/>
Public Property NVALPAS15() As Decimal
    Get
        Return Me.nVALPAS15Field
    End Get
    Set(ByVal value As Decimal)
        Me.nVALPAS15Field = value
    End Set
End Property

'''<remarks/>
<System.Xml.Serialization.XmlIgnoreAttribute()>
Public Property NVALPAS15Specified() As Boolean
    Get
        Return Me.nVALPAS15FieldSpecified
    End Get
    Set(ByVal value As Boolean)
        Me.nVALPAS15FieldSpecified = value
    End Set
End Property

'''<remarks/>
Public Property NVALPAS16() As Decimal
    Get
        Return Me.nVALPAS16Field
    End Get
    Set(ByVal value As Decimal)
        Me.nVALPAS16Field = value
    End Set
End Property

'''<remarks/>
<System.Xml.Serialization.XmlIgnoreAttribute()>
Public Property NVALPAS16Specified() As Boolean
    Get
        Return Me.nVALPAS16FieldSpecified
    End Get
    Set(ByVal value As Boolean)
        Me.nVALPAS16FieldSpecified = value
    End Set
End Property

'''<remarks/>
Public Property NVALPAS17() As Decimal
    Get
        Return Me.nVALPAS17Field
    End Get
    Set(ByVal value As Decimal)
        Me.nVALPAS17Field = value
    End Set
End Property

'''<remarks/>
<System.Xml.Serialization.XmlIgnoreAttribute()>
Public Property NVALPAS17Specified() As Boolean
    Get
        Return Me.nVALPAS17FieldSpecified
    End Get
    Set(ByVal value As Boolean)
        ' Setting this flag True is what puts NVALPAS17 into the record. The order of the two
        ' assignments does not matter, because only their state at serialization time is read.
        Me.nVALPAS17FieldSpecified = value
    End Set
End Property

'''<remarks/>
Public Property NVALPAS18() As Decimal
    Get
        Return Me.nVALPAS18Field
    End Get
    Set(ByVal value As Decimal)
        Me.nVALPAS18Field = value
    End Set
End Property

'''<remarks/>
<System.Xml.Serialization.XmlIgnoreAttribute()>
Public Property NVALPAS18Specified() As Boolean
    Get
        Return Me.nVALPAS18FieldSpecified
    End Get
    Set(ByVal value As Boolean)
        Me.nVALPAS18FieldSpecified = value
    End Set
End Property

'''<remarks/>
Public Property NVALPAS19() As Decimal
    Get
        Return Me.nVALPAS19Field
    End Get
    Set(ByVal value As Decimal)
        Me.nVALPAS19Field = value
    End Set
End Property

'''<remarks/>
<System.Xml.Serialization.XmlIgnoreAttribute()>
Public Property NVALPAS19Specified() As Boolean
    Get
        Return Me.nVALPAS19FieldSpecified
    End Get
    Set(ByVal value As Boolean)
        Me.nVALPAS19FieldSpecified = value
    End Set
End Property

'''<remarks/>
Public Property NVALPAS20() As Decimal
    Get
        Return Me.nVALPAS20Field
    End Get
    Set(ByVal value As Decimal)
        Me.nVALPAS20Field = value
    End Set
End Property

'''<remarks/>
<System.Xml.Serialization.XmlIgnoreAttribute()>
Public Property NVALPAS20Specified() As Boolean
    Get
        ' Reading a record and writing it back keeps presence as it was: an element absent on
        ' input comes back with this flag False and stays absent on output, as long as no caller
        ' sets the flag.
        Return Me.nVALPAS20FieldSpecified
    End Get
    Set(ByVal value As Boolean)
        Me.nVALPAS20FieldSpecified = value
    End Set
End Property

'''<remarks/>
Public Property NVALPAS21() As Decimal
    Get
        Return Me.nVALPAS21Field
    End Get
    Set(ByVal value As Decimal)
        Me.nVALPAS21Field = value
    End Set
End Property

'''<remarks/>
<System.Xml.Serialization.XmlIgnoreAttribute()>
Public Property NVALPAS21Specified() As Boolean
    Get
        Return Me.nVALPAS21FieldSpecified
    End Get
    Set(ByVal value As Boolean)
        Me.nVALPAS21FieldSpecified = value
    End Set
End Property

'''<remarks/>
Public Property NVALPAS22() As Decimal
    Get
        Return Me.nVALPAS22Field
    End Get
    Set(ByVal value As Decimal)
        Me.nVALPAS22Field = value
    End Set
End Property

'''<remarks/>
<System.Xml.Serialization.XmlIgnoreAttribute()>
Public Property NVALPAS22Specified() As Boolean
    Get
        Return Me.nVALPAS22FieldSpecified
    End Get
    Set(ByVal value As Boolean)
        Me.nVALPAS22FieldSpecified = value
    End Set
End Property

'''<remarks/>
Public Property NVALPAS23() As Decimal
    Get
        Return Me.nVALPAS23Field
    End Get
    Set(ByVal value As Decimal)
        Me.nVALPAS23Field = value
    End Set
End Property

'''<remarks/>
<System.Xml.Serialization.XmlIgnoreAttribute()>
Public Property NVALPAS23Specified() As Boolean
    Get
        Return Me.nVALPAS23FieldSpecified
    End Get
    Set(ByVal value As Boolean)
        Me.nVALPAS23FieldSpecified = value
    End Set
End Property

'''<remarks/>
Public Property NVALPAS24() As Decimal
    Get
        Return Me.nVALPAS24Field
    End Get
    Set(ByVal value As Decimal)
        ' No change notification is raised, so anything that displays or caches these values must
        ' read the property again after an assignment.
        Me.nVALPAS24Field = value
    End Set
End Property

'''<remarks/>
<System.Xml.Serialization.XmlIgnoreAttribute()>
Public Property NVALPAS24Specified() As Boolean
    Get
        Return Me.nVALPAS24FieldSpecified
    End Get
    Set(ByVal value As Boolean)
        Me.nVALPAS24FieldSpecified = value
    End Set
End Property

'''<remarks/>
Public Property NVALPAS25() As Decimal
    Get
        Return Me.nVALPAS25Field
    End Get
    Set(ByVal value As Decimal)
        Me.nVALPAS25Field = value
    End Set
End Property

'''<remarks/>
<System.Xml.Serialization.XmlIgnoreAttribute()>
Public Property NVALPAS25Specified() As Boolean
    Get
        Return Me.nVALPAS25FieldSpecified
    End Get
    Set(ByVal value As Boolean)
        ' A False flag means the element is missing, not that its value is zero. Code that builds
        ' totals from a parsed record must decide how to treat False flags rather than using the 0
        ' the getter returns.
        Me.nVALPAS25FieldSpecified = value
    End Set
End Property

'''<remarks/>
Public Property NVALPAS26() As Decimal
    Get
        Return Me.nVALPAS26Field
    End Get
    Set(ByVal value As Decimal)
        Me.nVALPAS26Field = value
    End Set
End Property

'''<remarks/>
<System.Xml.Serialization.XmlIgnoreAttribute()>
Public Property NVALPAS26Specified() As Boolean
    Get
        Return Me.nVALPAS26FieldSpecified
    End Get
    Set(ByVal value As Boolean)
        Me.nVALPAS26FieldSpecified = value
    End Set
End Property

'''<remarks/>
Public Property NVALPAS27() As Decimal
    Get
        Return Me.nVALPAS27Field
    End Get
    Set(ByVal value As Decimal)
        Me.nVALPAS27Field = value
    End Set
End Property

'''<remarks/>
<System.Xml.Serialization.XmlIgnoreAttribute()>
Public Property NVALPAS27Specified() As Boolean
    Get
        Return Me.nVALPAS27FieldSpecified
    End Get
    Set(ByVal value As Boolean)
        Me.nVALPAS27FieldSpecified = value
    End Set
End Property

'''<remarks/>
Public Property NVALPAS28() As Decimal
    Get
        Return Me.nVALPAS28Field
    End Get
    Set(ByVal value As Decimal)
        ' The debugger steps over these accessors rather than into them, so watch a value change
        ' where the caller assigns it.
        Me.nVALPAS28Field = value
    End Set
End Property

'''<remarks/>
<System.Xml.Serialization.XmlIgnoreAttribute()>
Public Property NVALPAS28Specified() As Boolean
    Get
        Return Me.nVALPAS28FieldSpecified
    End Get
    Set(ByVal value As Boolean)
        Me.nVALPAS28FieldSpecified = value
    End Set
End Property

'''<remarks/>
Public Property NVALPAS29() As Decimal
    Get
        Return Me.nVALPAS29Field
    End Get
    Set(ByVal value As Decimal)
        Me.nVALPAS29Field = value
    End Set
End Property

'''<remarks/>
<System.Xml.Serialization.XmlIgnoreAttribute()>
Public Property NVALPAS29Specified() As Boolean
    Get
        Return Me.nVALPAS29FieldSpecified
    End Get
    Set(ByVal value As Boolean)
        Me.nVALPAS29FieldSpecified = value
    End Set
End Property

'''<remarks/>
Public Property NVALPAS30() As Decimal
    Get
        Return Me.nVALPAS30Field
    End Get
    Set(ByVal value As Decimal)
        Me.nVALPAS30Field = value
    End Set
End Property

'''<remarks/>
<System.Xml.Serialization.XmlIgnoreAttribute()>
Public Property NVALPAS30Specified() As Boolean
    Get
        Return Me.nVALPAS30FieldSpecified
    End Get
    Set(ByVal value As Boolean)
        Me.nVALPAS30FieldSpecified = value
    End Set
End Property

'''<remarks/>
Public Property NVALPAS31() As Decimal
    Get
        Return Me.nVALPAS31Field
    End Get
    Set(ByVal value As Decimal)
        Me.nVALPAS31Field = value
    End Set
End Property

'''<remarks/>
<System.Xml.Serialization.XmlIgnoreAttribute()>
Public Property NVALPAS31Specified() As Boolean
    Get
        Return Me.nVALPAS31FieldSpecified
    End Get
    Set(ByVal value As Boolean)
        Me.nVALPAS31FieldSpecified = value
    End Set
End Property

'''<remarks/>
Public Property NVALPAS32() As Decimal
    Get
        Return Me.nVALPAS32Field
    End Get
    Set(ByVal value As Decimal)
        Me.nVALPAS32Field = value
    End Set
End Property

'''<remarks/>
<System.Xml.Serialization.XmlIgnoreAttribute()>
Public Property NVALPAS32Specified() As Boolean
    Get
        Return Me.nVALPAS32FieldSpecified
    End Get
    Set(ByVal value As Boolean)
        Me.nVALPAS32FieldSpecified = value
    End Set
End Property

'''<remarks/>
Public Property NVALPAS33() As Decimal
    Get
        Return Me.nVALPAS33Field
    End Get
    Set(ByVal value As Decimal)
        Me.nVALPAS33Field = value
    End Set
End Property

'''<remarks/>
<System.Xml.Serialization.XmlIgnoreAttribute()>
Public Property NVALPAS33Specified() As Boolean
    Get
        Return Me.nVALPAS33FieldSpecified
    End Get
    Set(ByVal value As Boolean)
        Me.nVALPAS33FieldSpecified = value
    End Set
End Property

'''<remarks/>
Public Property NVALPAS34() As Decimal
    Get
        Return Me.nVALPAS34Field
    End Get
    Set(ByVal value As Decimal)
        ' A value read from XML keeps the precision of its text: 10.50 parses back as a Decimal
        ' with scale 2.
        Me.nVALPAS34Field = value
    End Set
End Property

'''<remarks/>
<System.Xml.Serialization.XmlIgnoreAttribute()>
Public Property NVALPAS34Specified() As Boolean
    Get
        Return Me.nVALPAS34FieldSpecified
    End Get
    Set(ByVal value As Boolean)
        Me.nVALPAS34FieldSpecified = value
    End Set
End Property

'''<remarks/>
Public Property NVALPAS35() As Decimal
    Get
        Return Me.nVALPAS35Field
    End Get
    Set(ByVal value As Decimal)
        Me.nVALPAS35Field = value
    End Set
End Property

'''<remarks/>
<System.Xml.Serialization.XmlIgnoreAttribute()>
Public Property NVALPAS35Specified() As Boolean
    Get
        Return Me.nVALPAS35FieldSpecified
    End Get
    Set(ByVal value As Boolean)
        Me.nVALPAS35FieldSpecified = value
    End Set
End Property

'''<remarks/>
Public Property NVALPAS36() As Decimal
    Get
        Return Me.nVALPAS36Field
    End Get
    Set(ByVal value As Decimal)
        Me.nVALPAS36Field = value
    End Set
End Property

'''<remarks/>
<System.Xml.Serialization.XmlIgnoreAttribute()>
Public Property NVALPAS36Specified() As Boolean
    Get
        Return Me.nVALPAS36FieldSpecified
    End Get
    Set(ByVal value As Boolean)
        Me.nVALPAS36FieldSpecified = value
    End Set
End Property

'''<remarks/>
Public Property NVALPAS37() As Decimal
    Get
        Return Me.nVALPAS37Field
    End Get
    Set(ByVal value As Decimal)
        Me.nVALPAS37Field = value
    End Set
End Property

'''<remarks/>
<System.Xml.Serialization.XmlIgnoreAttribute()>
Public Property NVALPAS37Specified() As Boolean
    Get
        ' Read by the serializer in the same way as NVALPAS01Specified. If either this property or
        ' NVALPAS37 is renamed, the pairing breaks and the value is then always written, under the
        ' new name if the value property was the one renamed.
        Return Me.nVALPAS37FieldSpecified
    End Get
    Set(ByVal value As Boolean)
        ' Flags belong to each instance. A new instance starts with all thirty-seven flags False,
        ' so if no flag is set it serializes only TRIMESTRE and CLAVE, and CLAVE only when it is
        ' not Nothing.
        Me.nVALPAS37FieldSpecified = value
    End Set
End Property

End Class
