' Carries one record of a Date, two text values, a Boolean flag and one more text value between
' code and XML, each as a plain read/write property over its own private field with no checks or
' conversion.
Imports System.Xml.Serialization


''' <summary>
''' AnonymousType:=True means XmlSerializer handles this type only as the inline content of an
''' enclosing element, never as a named schema type.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0")> _
<System.SerializableAttribute()> _
<System.Diagnostics.DebuggerStepThroughAttribute()> _
<System.ComponentModel.DesignerCategoryAttribute("code")> _
<System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True)> _
Public Class DEC_ANUAL_DE_CORREDORESD_MOD12_DATOS_RECLAMACIONES
    
    Private tRIMESTREField As Date
    
    Private cLAVEField As String
    
    Private sDESSERVATENCLField As String
    
    ''' <summary>
    ''' With no DefaultValueAttribute, BLNDEFENSOR is written as false or true on every
    ''' serialisation; the explicit False only repeats the Boolean default.
    ''' </summary>
    Private bLNDEFENSORField As Boolean = False
    
    Private sDESDEFENSORField As String
    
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
    
    Public Property SDESSERVATENCL() As String
        Get
            Return Me.sDESSERVATENCLField
        End Get
        Set
            Me.sDESSERVATENCLField = value
        End Set
    End Property
    
    Public Property BLNDEFENSOR() As Boolean
        Get
            Return Me.bLNDEFENSORField
        End Get
        Set
            Me.bLNDEFENSORField = value
        End Set
    End Property
    
    Public Property SDESDEFENSOR() As String
        Get
            Return Me.sDESDEFENSORField
        End Get
        Set
            Me.sDESDEFENSORField = value
        End Set
    End Property

End Class
