' Maps one row about a pension fund or plan to and from XML through XmlSerializer. It is keyed by
' TRIMESTRE and CLAVE, with two text members, SCLAVEENT and SDESDENOMINACION. It carries _PI and
' _PC amounts for contributions and fees and two contract dates. Every Decimal and both contract
' dates are optional through Boolean ...Specified partners. The serializer writes the value only
' while its partner is True and sets the partner on read, so values and flags must be assigned
' together.
Imports System.Xml.Serialization

<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0"),  _
 System.SerializableAttribute(),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ComponentModel.DesignerCategoryAttribute("code"),  _
 System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=true)>  _
Public Class DEC_ANUAL_DE_CORREDORESD_MOD26_FONDOS_PLANES_PENSIONES
    
    ''' <summary>
    ''' Unlike the contract dates below, this Date has no flag, so it is written on every
    ''' serialization, as Date.MinValue if unset.
    ''' </summary>
    Private tRIMESTREField As Date
    
    Private cLAVEField As String
    
    ''' <summary>
    ''' Both text members are omitted from the XML when Nothing, since strings need no Specified
    ''' flag.
    ''' </summary>
    Private sCLAVEENTField As String
    
    Private sDESDENOMINACIONField As String
    
    ''' <summary>
    ''' Each amount from here on starts at 0, and only its flag separates an absent element from an
    ''' explicit zero.
    ''' </summary>
    Private nVALAPORTACION_PIField As Decimal
    
    Private nVALAPORTACION_PIFieldSpecified As Boolean
    
    Private nVALAPORTACION_PCField As Decimal
    
    Private nVALAPORTACION_PCFieldSpecified As Boolean
    
    Private nVALHONORARIOS_PIField As Decimal
    
    Private nVALHONORARIOS_PIFieldSpecified As Boolean
    
    Private nVALHONORARIOS_PCField As Decimal
    
    Private nVALHONORARIOS_PCFieldSpecified As Boolean
    
    ''' <summary>
    ''' Defaults to Date.MinValue, but it is written only while FECHA_INICIO_CONTRATOSpecified is
    ''' True, so a row can leave out its contract dates.
    ''' </summary>
    Private fECHA_INICIO_CONTRATOField As Date
    
    Private fECHA_INICIO_CONTRATOFieldSpecified As Boolean
    
    Private fECHA_FIN_CONTRATOField As Date
    
    Private fECHA_FIN_CONTRATOFieldSpecified As Boolean
    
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
    
    Public Property SCLAVEENT() As String
        Get
            Return Me.sCLAVEENTField
        End Get
        Set(value As String)
            Me.sCLAVEENTField = value
        End Set
    End Property
    
    Public Property SDESDENOMINACION() As String
        Get
            Return Me.sDESDENOMINACIONField
        End Get
        Set(value As String)
            Me.sDESDENOMINACIONField = value
        End Set
    End Property
    
    Public Property NVALAPORTACION_PI() As Decimal
        Get
            Return Me.nVALAPORTACION_PIField
        End Get
        Set(value As Decimal)
            Me.nVALAPORTACION_PIField = value
        End Set
    End Property
    
    ''' <summary>
    ''' Kept out of the XML by XmlIgnore; XmlSerializer links it to NVALAPORTACION_PI by name.
    ''' </summary>
    <System.Xml.Serialization.XmlIgnoreAttribute()>  _
    Public Property NVALAPORTACION_PISpecified() As Boolean
        Get
            Return Me.nVALAPORTACION_PIFieldSpecified
        End Get
        Set(value As Boolean)
            Me.nVALAPORTACION_PIFieldSpecified = value
        End Set
    End Property
    
    Public Property NVALAPORTACION_PC() As Decimal
        Get
            Return Me.nVALAPORTACION_PCField
        End Get
        Set(value As Decimal)
            Me.nVALAPORTACION_PCField = value
        End Set
    End Property
    
    <System.Xml.Serialization.XmlIgnoreAttribute()>  _
    Public Property NVALAPORTACION_PCSpecified() As Boolean
        Get
            Return Me.nVALAPORTACION_PCFieldSpecified
        End Get
        Set(value As Boolean)
            Me.nVALAPORTACION_PCFieldSpecified = value
        End Set
    End Property
    
    Public Property NVALHONORARIOS_PI() As Decimal
        Get
            Return Me.nVALHONORARIOS_PIField
        End Get
        Set(value As Decimal)
            Me.nVALHONORARIOS_PIField = value
        End Set
    End Property
    
    <System.Xml.Serialization.XmlIgnoreAttribute()>  _
    Public Property NVALHONORARIOS_PISpecified() As Boolean
        Get
            Return Me.nVALHONORARIOS_PIFieldSpecified
        End Get
        Set(value As Boolean)
            Me.nVALHONORARIOS_PIFieldSpecified = value
        End Set
    End Property
    
    Public Property NVALHONORARIOS_PC() As Decimal
        Get
            Return Me.nVALHONORARIOS_PCField
        End Get
        Set(value As Decimal)
            Me.nVALHONORARIOS_PCField = value
        End Set
    End Property
    
    <System.Xml.Serialization.XmlIgnoreAttribute()>  _
    Public Property NVALHONORARIOS_PCSpecified() As Boolean
        Get
            Return Me.nVALHONORARIOS_PCFieldSpecified
        End Get
        Set(value As Boolean)
            Me.nVALHONORARIOS_PCFieldSpecified = value
        End Set
    End Property
    
    ''' <summary>
    ''' Setting a date here does not set FECHA_INICIO_CONTRATOSpecified; both must be assigned for
    ''' the element to appear.
    ''' </summary>
    Public Property FECHA_INICIO_CONTRATO() As Date
        Get
            Return Me.fECHA_INICIO_CONTRATOField
        End Get
        Set(value As Date)
            Me.fECHA_INICIO_CONTRATOField = value
        End Set
    End Property
    
    <System.Xml.Serialization.XmlIgnoreAttribute()>  _
    Public Property FECHA_INICIO_CONTRATOSpecified() As Boolean
        Get
            Return Me.fECHA_INICIO_CONTRATOFieldSpecified
        End Get
        Set(value As Boolean)
            Me.fECHA_INICIO_CONTRATOFieldSpecified = value
        End Set
    End Property
    
    ''' <summary>
    ''' Has its own flag, independent of the start date, so either contract date can be sent alone.
    ''' Nothing here checks that the end date falls after the start date.
    ''' </summary>
    Public Property FECHA_FIN_CONTRATO() As Date
        Get
            Return Me.fECHA_FIN_CONTRATOField
        End Get
        Set(value As Date)
            Me.fECHA_FIN_CONTRATOField = value
        End Set
    End Property
    
    <System.Xml.Serialization.XmlIgnoreAttribute()>  _
    Public Property FECHA_FIN_CONTRATOSpecified() As Boolean
        Get
            Return Me.fECHA_FIN_CONTRATOFieldSpecified
        End Get
        Set(value As Boolean)
            Me.fECHA_FIN_CONTRATOFieldSpecified = value
        End Set
    End Property
    
End Class
