Imports System.Xml.Serialization

''' <summary>
''' Income and expense rows holding twenty-one lines, NVALIG01 to NVALIG21. Each line is an optional
''' Decimal with its own flag. Element names are the property names, so renumbering a line changes
''' which element its value lands in.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0"),  _
 System.SerializableAttribute(),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ComponentModel.DesignerCategoryAttribute("code"),  _
 System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=true)>  _
Public Class DEC_ANUAL_DE_CORREDORESD_MOD31_INGRESOS_GASTOS
    
    ''' <summary>
    ''' TRIMESTRE has no flag and is written on every record, as DateTime.MinValue if it was never
    ''' set.
    ''' </summary>
    Private tRIMESTREField As Date
    
    ''' <summary>
    ''' CLAVE is omitted from the XML when Nothing.
    ''' </summary>
    Private cLAVEField As String
    
    ''' <summary>
    ''' The value and the flag are separate fields. Both must be kept in step, because the flag
    ''' alone decides output and a Decimal cannot signal "absent".
    ''' </summary>
    Private nVALIG01Field As Decimal
    
    ''' <summary>
    ''' Like every flag here it has no initializer, so a newly constructed record starts with all
    ''' twenty-one flags False and writes only TRIMESTRE, plus CLAVE once that is set.
    ''' </summary>
    Private nVALIG01FieldSpecified As Boolean
    
    ''' <summary>
    ''' Each line after 01 repeats the same value-and-flag pair, and because the fields are private,
    ''' the public properties are the only way callers or the serializer reach them.
    ''' </summary>
    Private nVALIG02Field As Decimal
    
    Private nVALIG02FieldSpecified As Boolean
    
    Private nVALIG03Field As Decimal
    
    Private nVALIG03FieldSpecified As Boolean
    
    Private nVALIG04Field As Decimal
    
    Private nVALIG04FieldSpecified As Boolean
    
    ''' <summary>
    ''' These fields hold no logic. The order of elements in the XML follows the public properties,
    ''' not the places where these private fields are declared.
    ''' </summary>
    Private nVALIG05Field As Decimal
    
    Private nVALIG05FieldSpecified As Boolean
    
    Private nVALIG06Field As Decimal
    
    Private nVALIG06FieldSpecified As Boolean
    
    Private nVALIG07Field As Decimal
    
    Private nVALIG07FieldSpecified As Boolean
    
    Private nVALIG08Field As Decimal
    
    Private nVALIG08FieldSpecified As Boolean
    
    Private nVALIG09Field As Decimal
    
    Private nVALIG09FieldSpecified As Boolean
    
    Private nVALIG10Field As Decimal
    
    Private nVALIG10FieldSpecified As Boolean
    
    Private nVALIG11Field As Decimal
    
    Private nVALIG11FieldSpecified As Boolean
    
    Private nVALIG12Field As Decimal
    
    Private nVALIG12FieldSpecified As Boolean
    
    Private nVALIG13Field As Decimal
    
    Private nVALIG13FieldSpecified As Boolean
    
    Private nVALIG14Field As Decimal
    
    Private nVALIG14FieldSpecified As Boolean
    
    Private nVALIG15Field As Decimal
    
    Private nVALIG15FieldSpecified As Boolean
    
    Private nVALIG16Field As Decimal
    
    Private nVALIG16FieldSpecified As Boolean
    
    Private nVALIG17Field As Decimal
    
    Private nVALIG17FieldSpecified As Boolean
    
    Private nVALIG18Field As Decimal
    
    Private nVALIG18FieldSpecified As Boolean
    
    Private nVALIG19Field As Decimal
    
    Private nVALIG19FieldSpecified As Boolean
    
    Private nVALIG20Field As Decimal
    
    Private nVALIG20FieldSpecified As Boolean
    
    Private nVALIG21Field As Decimal
    
    Private nVALIG21FieldSpecified As Boolean
    
    Public Property TRIMESTRE() As Date
        Get
            ' Returns the stored Date unchanged. The serializer writes it as a full xs:dateTime,
            ' so both the time of day and the value's DateTimeKind show in the text.
            Return Me.tRIMESTREField
        End Get
        Set(value As Date)
            ' Accepts any Date without a range check. On reading, a missing TRIMESTRE element is
            ' simply never assigned, so the field keeps its default.
            Me.tRIMESTREField = value
        End Set
    End Property
    
    Public Property CLAVE() As String
        Get
            ' Returns the stored reference, Nothing until assigned. After deserialization it is
            ' still Nothing when the source had no CLAVE element.
            Return Me.cLAVEField
        End Get
        Set(value As String)
            ' No trimming, length or content check is applied. The serializer writes the string as
            ' given, escaping XML special characters such as & and <.
            Me.cLAVEField = value
        End Set
    End Property
    
    ''' <summary>
    ''' Example: NVALIG01 = 0 with NVALIG01Specified = True writes an element holding 0. With the
    ''' flag False the element is absent. Assigning a value never sets the flag, and this applies to
    ''' every line through NVALIG21.
    ''' </summary>
    Public Property NVALIG01() As Decimal
        Get
            ' Returns the stored value even while the flag is False, so a value set earlier and
            ' then switched off is still visible here although it is not written.
            Return Me.nVALIG01Field
        End Get
        Set(value As Decimal)
            Me.nVALIG01Field = value
        End Set
    End Property
    
    ''' <summary>
    ''' The serializer pairs this flag with NVALIG01 by name plus "Specified". XmlIgnore keeps the
    ''' flag out of the XML. On reading, a missing element leaves NVALIG01 at 0 and the flag False.
    ''' </summary>
    <System.Xml.Serialization.XmlIgnoreAttribute()>  _
    Public Property NVALIG01Specified() As Boolean
        Get
            ' When reading, the serializer sets this flag to True for an NVALIG01 element it
            ' finds. After deserialization it therefore records whether the source document
            ' contained the line.
            Return Me.nVALIG01FieldSpecified
        End Get
        Set(value As Boolean)
            ' Turning the flag off keeps the stored Decimal. Turning it back on later writes that
            ' earlier value again, not 0.
            Me.nVALIG01FieldSpecified = value
        End Set
    End Property
    
    ''' <summary>
    ''' Code that totals lines after reading gets 0 for absent ones. Absent and zero look the same
    ''' unless the flag is checked. Example: if only NVALIG01 = 10 and NVALIG02 = 5 are present, the
    ''' sum of all twenty-one lines is 15 either way.
    ''' </summary>
    Public Property NVALIG02() As Decimal
        Get
            ' Decimals are written with invariant formatting, so 1234.5 appears as 1234.5 with a
            ' period and no thousands separator, whatever the thread culture.
            Return Me.nVALIG02Field
        End Get
        Set(value As Decimal)
            Me.nVALIG02Field = value
        End Set
    End Property
    
    ''' <summary>
    ''' The pairing works by name only. If NVALIG02 or this flag is renamed without the other, the
    ''' pairing breaks and the serializer then writes NVALIG02 on every record.
    ''' </summary>
    <System.Xml.Serialization.XmlIgnoreAttribute()>  _
    Public Property NVALIG02Specified() As Boolean
        Get
            Return Me.nVALIG02FieldSpecified
        End Get
        Set(value As Boolean)
            Me.nVALIG02FieldSpecified = value
        End Set
    End Property
    
    ''' <summary>
    ''' If an incoming NVALIG03 element holds text that does not parse as a decimal, deserialization
    ''' throws instead of leaving the line at 0.
    ''' </summary>
    Public Property NVALIG03() As Decimal
        Get
            Return Me.nVALIG03Field
        End Get
        Set(value As Decimal)
            Me.nVALIG03Field = value
        End Set
    End Property
    
    <System.Xml.Serialization.XmlIgnoreAttribute()>  _
    Public Property NVALIG03Specified() As Boolean
        Get
            Return Me.nVALIG03FieldSpecified
        End Get
        Set(value As Boolean)
            Me.nVALIG03FieldSpecified = value
        End Set
    End Property
    
    Public Property NVALIG04() As Decimal
        Get
            Return Me.nVALIG04Field
        End Get
        Set(value As Decimal)
            ' There is no sign or range check. A value such as -75.20 is stored and written with
            ' its minus sign, so any rule about negative amounts must be enforced by callers.
            Me.nVALIG04Field = value
        End Set
    End Property
    
    <System.Xml.Serialization.XmlIgnoreAttribute()>  _
    Public Property NVALIG04Specified() As Boolean
        Get
            Return Me.nVALIG04FieldSpecified
        End Get
        Set(value As Boolean)
            ' Setting this True while NVALIG04 was never assigned writes an element holding 0,
            ' which a reader cannot tell apart from a reported zero.
            Me.nVALIG04FieldSpecified = value
        End Set
    End Property
    
    Public Property NVALIG05() As Decimal
        Get
            Return Me.nVALIG05Field
        End Get
        Set(value As Decimal)
            Me.nVALIG05Field = value
        End Set
    End Property
    
    <System.Xml.Serialization.XmlIgnoreAttribute()>  _
    Public Property NVALIG05Specified() As Boolean
        Get
            Return Me.nVALIG05FieldSpecified
        End Get
        Set(value As Boolean)
            Me.nVALIG05FieldSpecified = value
        End Set
    End Property
    
    Public Property NVALIG06() As Decimal
        Get
            Return Me.nVALIG06Field
        End Get
        Set(value As Decimal)
            Me.nVALIG06Field = value
        End Set
    End Property
    
    <System.Xml.Serialization.XmlIgnoreAttribute()>  _
    Public Property NVALIG06Specified() As Boolean
        Get
            Return Me.nVALIG06FieldSpecified
        End Get
        Set(value As Boolean)
            ' Each flag is independent of the others. Any subset of the twenty-one lines may be
            ' present, and nothing here requires lines to be filled in order.
            Me.nVALIG06FieldSpecified = value
        End Set
    End Property
    
    Public Property NVALIG07() As Decimal
        Get
            Return Me.nVALIG07Field
        End Get
        Set(value As Decimal)
            ' Decimal keeps the scale it was given, so 10.5 and 10.50 compare equal here but are
            ' written with different digits.
            Me.nVALIG07Field = value
        End Set
    End Property
    
    <System.Xml.Serialization.XmlIgnoreAttribute()>  _
    Public Property NVALIG07Specified() As Boolean
        Get
            Return Me.nVALIG07FieldSpecified
        End Get
        Set(value As Boolean)
            Me.nVALIG07FieldSpecified = value
        End Set
    End Property
    
    Public Property NVALIG08() As Decimal
        Get
            Return Me.nVALIG08Field
        End Get
        Set(value As Decimal)
            Me.nVALIG08Field = value
        End Set
    End Property
    
    <System.Xml.Serialization.XmlIgnoreAttribute()>  _
    Public Property NVALIG08Specified() As Boolean
        Get
            Return Me.nVALIG08FieldSpecified
        End Get
        Set(value As Boolean)
            Me.nVALIG08FieldSpecified = value
        End Set
    End Property
    
    Public Property NVALIG09() As Decimal
        Get
            Return Me.nVALIG09Field
        End Get
        Set(value As Decimal)
            ' Decimal is a value type, so the field gets its own copy. Later changes to the
            ' caller's variable do not reach this record.
            Me.nVALIG09Field = value
        End Set
    End Property
    
    <System.Xml.Serialization.XmlIgnoreAttribute()>  _
    Public Property NVALIG09Specified() As Boolean
        Get
            Return Me.nVALIG09FieldSpecified
        End Get
        Set(value As Boolean)
            Me.nVALIG09FieldSpecified = value
        End Set
    End Property
    
    Public Property NVALIG10() As Decimal
        Get
            Return Me.nVALIG10Field
        End Get
        Set(value As Decimal)
            Me.nVALIG10Field = value
        End Set
    End Property
    
    <System.Xml.Serialization.XmlIgnoreAttribute()>  _
    Public Property NVALIG10Specified() As Boolean
        Get
            Return Me.nVALIG10FieldSpecified
        End Get
        Set(value As Boolean)
            Me.nVALIG10FieldSpecified = value
        End Set
    End Property
    
    Public Property NVALIG11() As Decimal
        Get
            Return Me.nVALIG11Field
        End Get
        Set(value As Decimal)
            Me.nVALIG11Field = value
        End Set
    End Property
    
    <System.Xml.Serialization.XmlIgnoreAttribute()>  _
    Public Property NVALIG11Specified() As Boolean
        Get
            Return Me.nVALIG11FieldSpecified
        End Get
        Set(value As Boolean)
            Me.nVALIG11FieldSpecified = value
        End Set
    End Property
    
    Public Property NVALIG12() As Decimal
        Get
            Return Me.nVALIG12Field
        End Get
        Set(value As Decimal)
            ' Setters raise no change notification, so code that displays or caches this record
            ' must read the properties again after assigning them.
            Me.nVALIG12Field = value
        End Set
    End Property
    
    <System.Xml.Serialization.XmlIgnoreAttribute()>  _
    Public Property NVALIG12Specified() As Boolean
        Get
            Return Me.nVALIG12FieldSpecified
        End Get
        Set(value As Boolean)
            Me.nVALIG12FieldSpecified = value
        End Set
    End Property
    
    Public Property NVALIG13() As Decimal
        Get
            Return Me.nVALIG13Field
        End Get
        Set(value As Decimal)
            Me.nVALIG13Field = value
        End Set
    End Property
    
    <System.Xml.Serialization.XmlIgnoreAttribute()>  _
    Public Property NVALIG13Specified() As Boolean
        Get
            Return Me.nVALIG13FieldSpecified
        End Get
        Set(value As Boolean)
            Me.nVALIG13FieldSpecified = value
        End Set
    End Property
    
    Public Property NVALIG14() As Decimal
        Get
            Return Me.nVALIG14Field
        End Get
        Set(value As Decimal)
            Me.nVALIG14Field = value
        End Set
    End Property
    
    <System.Xml.Serialization.XmlIgnoreAttribute()>  _
    Public Property NVALIG14Specified() As Boolean
        Get
            Return Me.nVALIG14FieldSpecified
        End Get
        Set(value As Boolean)
            Me.nVALIG14FieldSpecified = value
        End Set
    End Property
    
    Public Property NVALIG15() As Decimal
        Get
            Return Me.nVALIG15Field
        End Get
        Set(value As Decimal)
            Me.nVALIG15Field = value
        End Set
    End Property
    
    <System.Xml.Serialization.XmlIgnoreAttribute()>  _
    Public Property NVALIG15Specified() As Boolean
        Get
            Return Me.nVALIG15FieldSpecified
        End Get
        Set(value As Boolean)
            Me.nVALIG15FieldSpecified = value
        End Set
    End Property
    
    Public Property NVALIG16() As Decimal
        Get
            Return Me.nVALIG16Field
        End Get
        Set(value As Decimal)
            Me.nVALIG16Field = value
        End Set
    End Property
    
    <System.Xml.Serialization.XmlIgnoreAttribute()>  _
    Public Property NVALIG16Specified() As Boolean
        Get
            Return Me.nVALIG16FieldSpecified
        End Get
        Set(value As Boolean)
            Me.nVALIG16FieldSpecified = value
        End Set
    End Property
    
    Public Property NVALIG17() As Decimal
        Get
            Return Me.nVALIG17Field
        End Get
        Set(value As Decimal)
            Me.nVALIG17Field = value
        End Set
    End Property
    
    <System.Xml.Serialization.XmlIgnoreAttribute()>  _
    Public Property NVALIG17Specified() As Boolean
        Get
            Return Me.nVALIG17FieldSpecified
        End Get
        Set(value As Boolean)
            Me.nVALIG17FieldSpecified = value
        End Set
    End Property
    
    Public Property NVALIG18() As Decimal
        Get
            Return Me.nVALIG18Field
        End Get
        Set(value As Decimal)
            Me.nVALIG18Field = value
        End Set
    End Property
    
    <System.Xml.Serialization.XmlIgnoreAttribute()>  _
    Public Property NVALIG18Specified() As Boolean
        Get
            Return Me.nVALIG18FieldSpecified
        End Get
        Set(value As Boolean)
            Me.nVALIG18FieldSpecified = value
        End Set
    End Property
    
    Public Property NVALIG19() As Decimal
        Get
            Return Me.nVALIG19Field
        End Get
        Set(value As Decimal)
            Me.nVALIG19Field = value
        End Set
    End Property
    
    <System.Xml.Serialization.XmlIgnoreAttribute()>  _
    Public Property NVALIG19Specified() As Boolean
        Get
            Return Me.nVALIG19FieldSpecified
        End Get
        Set(value As Boolean)
            Me.nVALIG19FieldSpecified = value
        End Set
    End Property
    
    Public Property NVALIG20() As Decimal
        Get
            Return Me.nVALIG20Field
        End Get
        Set(value As Decimal)
            ' The value is kept at full Decimal precision with no rounding to cents, so 12.345 is
            ' stored and written with three decimals.
            Me.nVALIG20Field = value
        End Set
    End Property
    
    <System.Xml.Serialization.XmlIgnoreAttribute()>  _
    Public Property NVALIG20Specified() As Boolean
        Get
            Return Me.nVALIG20FieldSpecified
        End Get
        Set(value As Boolean)
            Me.nVALIG20FieldSpecified = value
        End Set
    End Property
    
    ''' <summary>
    ''' Last line in the sequence. A property added after it is written after NVALIG21.
    ''' </summary>
    Public Property NVALIG21() As Decimal
        Get
            Return Me.nVALIG21Field
        End Get
        Set(value As Decimal)
            Me.nVALIG21Field = value
        End Set
    End Property
    
    <System.Xml.Serialization.XmlIgnoreAttribute()>  _
    Public Property NVALIG21Specified() As Boolean
        Get
            Return Me.nVALIG21FieldSpecified
        End Get
        Set(value As Boolean)
            ' When one record is copied into another, all twenty-one flags must be copied along
            ' with the values. Otherwise the copy writes a different set of lines.
            Me.nVALIG21FieldSpecified = value
        End Set
    End Property
    
End Class
