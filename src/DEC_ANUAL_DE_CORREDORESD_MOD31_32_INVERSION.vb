' Maps a row of two Decimal amounts and one Boolean, keyed by TRIMESTRE and CLAVE, to and from XML
' through XmlSerializer. Each of the three values has a ...Specified partner. The serializer
' writes the value only while the partner is True and sets the partner when the element is read.
Imports System.Xml.Serialization

<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0"),  _
 System.SerializableAttribute(),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ComponentModel.DesignerCategoryAttribute("code"),  _
 System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=true)>  _
Public Class DEC_ANUAL_DE_CORREDORESD_MOD31_32_INVERSION
    
    ''' <summary>
    ''' Has no flag and is always written, as Date.MinValue when never assigned.
    ''' </summary>
    Private tRIMESTREField As Date
    
    Private cLAVEField As String
    
    ''' <summary>
    ''' Starts at 0; after reading, NVALVALORACFSpecified tells whether the element was actually
    ''' present.
    ''' </summary>
    Private nVALVALORACFField As Decimal
    
    Private nVALVALORACFFieldSpecified As Boolean
    
    Private nVALINVERSIONField As Decimal
    
    Private nVALINVERSIONFieldSpecified As Boolean
    
    ''' <summary>
    ''' Although it has an s prefix like the string members, this is a Boolean, which XmlSerializer
    ''' writes as true or false.
    ''' </summary>
    Private sCODMEDCOMField As Boolean
    
    ''' <summary>
    ''' Together with its value this gives three states: absent (flag False), true, or false. With
    ''' the flag False, a stored True is not written.
    ''' </summary>
    Private sCODMEDCOMFieldSpecified As Boolean
    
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
    
    Public Property NVALVALORACF() As Decimal
        Get
            Return Me.nVALVALORACFField
        End Get
        Set(value As Decimal)
            Me.nVALVALORACFField = value
        End Set
    End Property
    
    <System.Xml.Serialization.XmlIgnoreAttribute()>  _
    Public Property NVALVALORACFSpecified() As Boolean
        Get
            Return Me.nVALVALORACFFieldSpecified
        End Get
        Set(value As Boolean)
            Me.nVALVALORACFFieldSpecified = value
        End Set
    End Property
    
    Public Property NVALINVERSION() As Decimal
        Get
            Return Me.nVALINVERSIONField
        End Get
        Set(value As Decimal)
            Me.nVALINVERSIONField = value
        End Set
    End Property
    
    <System.Xml.Serialization.XmlIgnoreAttribute()>  _
    Public Property NVALINVERSIONSpecified() As Boolean
        Get
            Return Me.nVALINVERSIONFieldSpecified
        End Get
        Set(value As Boolean)
            Me.nVALINVERSIONFieldSpecified = value
        End Set
    End Property
    
    ''' <summary>
    ''' The setter leaves SCODMEDCOMSpecified alone, so a caller that assigns False must also set
    ''' the flag to True for an explicit false to be written.
    ''' </summary>
    Public Property SCODMEDCOM() As Boolean
        Get
            Return Me.sCODMEDCOMField
        End Get
        Set(value As Boolean)
            Me.sCODMEDCOMField = value
        End Set
    End Property
    
    <System.Xml.Serialization.XmlIgnoreAttribute()>  _
    Public Property SCODMEDCOMSpecified() As Boolean
        Get
            Return Me.sCODMEDCOMFieldSpecified
        End Get
        Set(value As Boolean)
            Me.sCODMEDCOMFieldSpecified = value
        End Set
    End Property
    
End Class
