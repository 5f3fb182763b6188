''' <summary>
''' Plain data records that the .NET XmlSerializer maps to and from anonymous XML element types, one
''' class per record kind, with no logic beyond storing values. Each public property reads or writes
''' one private field and becomes one child element. Callers fill an instance and serialize it, or
''' deserialize XML and read the properties. Value-type members that may be absent are paired with
''' an XmlIgnore'd Specified flag. The serializer reads that flag when writing and sets it when
''' reading, so a caller must set both the value and its flag. The Serializable attribute also lets
''' the private fields, flags included, travel through runtime serialization.
''' </summary>
<Serializable(),
 System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0"),
 System.Diagnostics.DebuggerStepThroughAttribute(),
 System.ComponentModel.DesignerCategoryAttribute("code"),
 System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True)>
Public Class DEC_ANUAL_DE_CORREDORESD_MOD01_02_DECLARACION
    Inherits Object

    ''' <summary>
    ''' A Date with no Specified companion, so the serializer always writes it. If it is never
    ''' assigned it holds DateTime.MinValue and goes out as 0001-01-01T00:00:00. The Kind of the
    ''' assigned value decides whether a time zone offset is appended to the written text.
    ''' </summary>
    Private tRIMESTREField As Date

    ''' <summary>
    ''' Reference-typed members like this one need no Specified flag. When the string is Nothing the
    ''' serializer leaves its element out, and an absent element on read leaves the field Nothing.
    ''' </summary>
    Private cLAVEField As String

    ''' <summary>
    ''' The Short range is -32768 to 32767. An XML value outside it, such as 40000, makes
    ''' deserialization throw rather than clamp. With no Specified flag, an unset value is written
    ''' as 0.
    ''' </summary>
    Private nCODTIPOAGENTEField As Short

    ''' <summary>
    ''' This is written on every serialization, and nothing here limits which Short values are
    ''' allowed beyond the type's own range.
    ''' </summary>
    Private nCODTIPOSEGUROField As Short

    ''' <summary>
    ''' Although the name starts with s, the type is Boolean, so the element text is true or false
    ''' rather than a code string. A caller mapping it from a string must convert first.
    ''' </summary>
    Private sCODMEDCOMField As Boolean

    ''' <summary>
    ''' This is the gate for the Boolean above: while it is False, the element is omitted even if
    ''' the value is True. Reading XML that contains the element sets it True. For example, value
    ''' True with the flag False writes nothing, while the flag True writes true.
    ''' </summary>
    Private sCODMEDCOMFieldSpecified As Boolean

    ''' <summary>
    ''' Strings in this record carry no length or format check, and whatever is assigned is written.
    ''' An empty string still produces an empty element, which differs from the omission caused by
    ''' Nothing.
    ''' </summary>
    Private sCODCIFField As String

    Private sCODGENField As String

    Private sDESENTIDADField As String

    Private sDESCALLEField As String

    Private sDESPOBLACIONField As String

    Private sCODPROVINCIAField As String

    Private sCODPOSTALField As String

    ''' <summary>
    ''' This is held as String, so the assigned text is written verbatim, leading zeros or spaces
    ''' included, and nothing checks that it is numeric. The same holds for the two fields below.
    ''' </summary>
    Private nVALTFNOField As String

    Private nVALFAXField As String

    Private nVALMOVILField As String

    Private sDESEMAILField As String

    Private sDESDOMINIOField As String

    ''' <summary>
    ''' This Boolean has a Specified flag, unlike the four Boolean fields further down that are
    ''' always written. Here, False with the flag unset and False with the flag set produce
    ''' different XML: no element versus false.
    ''' </summary>
    Private bLNGRUPOField As Boolean

    ''' <summary>
    ''' The serializer links BLNGRUPO and BLNGRUPOSpecified only by the Specified suffix on the same
    ''' name, so renaming one without the other breaks the pairing.
    ''' </summary>
    Private bLNGRUPOFieldSpecified As Boolean

    ''' <summary>
    ''' The group strings that follow are independent of BLNGRUPO. Nothing clears them when the flag
    ''' or value is False, so they are written whenever they are not Nothing.
    ''' </summary>
    Private sDESGRUPOField As String

    Private sDESGRUPODOMICILIOField As String

    Private sDESGRUPOPOBLACIONField As String

    Private sCODGRUPOPROVINCIAField As String

    Private sCODGRUPOCODPOSTALField As String

    Private sCODGRUPOCODPAISField As String

    ''' <summary>
    ''' This is initialized to 0 to match the DefaultValue(0) on its property. The serializer
    ''' therefore skips the element whenever the value is 0, and an instance read from XML without
    ''' the element also ends at 0. Changing the initializer or the attribute without the other
    ''' breaks that round trip.
    ''' </summary>
    Private nVALGRUPOENTField As Long = 0

    Private sDESGRUPOCONTROLField As String

    Private sDESRLEGALField As String

    Private sDESENTIDAD1Field As String

    Private sDESCARGORLEGALField As String

    ''' <summary>
    ''' Decimal keeps its exact base-10 digits and scale and is written with invariant formatting.
    ''' For example, 1500.50 goes out as 1500.50 whatever the machine culture is.
    ''' </summary>
    Private nVALCSOCIALField As Decimal

    ''' <summary>
    ''' This flag tells absent apart from zero. After reading XML without the element, the value is
    ''' 0 and this is False; an explicit 0 element yields 0 with this True. Setting the value alone
    ''' leaves the element unwritten.
    ''' </summary>
    Private nVALCSOCIALFieldSpecified As Boolean

    Private sDESENTPOLIZAField As String

    Private nVALCUANTIAPOLIZAField As Decimal

    ''' <summary>
    ''' This follows the same optional pattern as NVALCSOCIAL: the value and the flag must both be
    ''' set for the element to appear.
    ''' </summary>
    Private nVALCUANTIAPOLIZAFieldSpecified As Boolean

    Private nVALLIMITEPOLIZAField As Decimal

    Private nVALLIMITEPOLIZAFieldSpecified As Boolean

    ''' <summary>
    ''' This is an optional date, written only while the flag below is True, so the
    ''' DateTime.MinValue default is never emitted for an unset value.
    ''' </summary>
    Private dFECINIPOLIZAField As Date

    Private dFECINIPOLIZAFieldSpecified As Boolean

    ''' <summary>
    ''' The class does not compare this with the start date above. Any pair of dates, including an
    ''' end before the start, is stored and written as given.
    ''' </summary>
    Private dFECFINPOLIZAField As Date

    Private dFECFINPOLIZAFieldSpecified As Boolean

    ''' <summary>
    ''' The four Boolean fields from here have no Specified flag and no DefaultValue, so each is
    ''' always written, as false unless set. The explicit False initializer equals the type's
    ''' default anyway.
    ''' </summary>
    Private bLNFCOPCNField As Boolean = False

    Private bLNFCOPCSField As Boolean = False

    Private bLNFCOINSField As Boolean = False

    Private bLNFCOINNField As Boolean = False

    Private sDESNFAVALENTIDADField As String

    ''' <summary>
    ''' The amount and its flag are independent of the name string above. Nothing ties them
    ''' together, so an amount can be written without a name, or the reverse.
    ''' </summary>
    Private nVALNFAVALField As Decimal

    Private nVALNFAVALFieldSpecified As Boolean

    Private sDESNFSEGENTIDADField As String

    Private nVALNFASEGField As Decimal

    ''' <summary>
    ''' This is the flag for NVALNFASEG. While it is False the amount is omitted even if non-zero;
    ''' for example, 2500 with the flag False writes nothing.
    ''' </summary>
    Private nVALNFASEGFieldSpecified As Boolean

    '''<remarks/>
    Public Property TRIMESTRE() As Date
        Get
            ' The getter hands back the stored field directly. No property in these classes
            ' computes or converts a value on the way out.
            Return Me.tRIMESTREField
        End Get
        Set(ByVal value As Date)
            ' The setter stores the value as given with no validation. Every setter in these
            ' classes is a plain assignment like this one.
            Me.tRIMESTREField = value
        End Set
    End Property

    '''<remarks/>
    Public Property CLAVE() As String
        Get
            Return Me.cLAVEField
        End Get
        Set(ByVal value As String)
            ' Assigning Nothing is accepted and causes the element to be omitted on the next
            ' serialization.
            Me.cLAVEField = value
        End Set
    End Property

    '''<remarks/>
    Public Property NCODTIPOAGENTE() As Short
        Get
            Return Me.nCODTIPOAGENTEField
        End Get
        Set(ByVal value As Short)
            ' A Short setter accepts any value in the type's range. Callers converting from
            ' Integer must do so before assignment, and an out-of-range input throws in that
            ' conversion.
            Me.nCODTIPOAGENTEField = value
        End Set
    End Property

    '''<remarks/>
    Public Property NCODTIPOSEGURO() As Short
        Get
            Return Me.nCODTIPOSEGUROField
        End Get
        Set(ByVal value As Short)
            Me.nCODTIPOSEGUROField = value
        End Set
    End Property

    '''<remarks/>
    Public Property SCODMEDCOM() As Boolean
        Get
            Return Me.sCODMEDCOMField
        End Get
        Set(ByVal value As Boolean)
            ' Setting SCODMEDCOM does not touch SCODMEDCOMSpecified. A caller must also set the
            ' flag, or the value is left out of the output.
            Me.sCODMEDCOMField = value
        End Set
    End Property

    '''<remarks/>
    <System.Xml.Serialization.XmlIgnoreAttribute()>
    Public Property SCODMEDCOMSpecified() As Boolean
        Get
            ' XmlIgnore keeps this flag itself out of the XML. The serializer still finds it
            ' through the Specified suffix on the SCODMEDCOM name.
            Return Me.sCODMEDCOMFieldSpecified
        End Get
        Set(ByVal value As Boolean)
            ' The serializer calls this setter with True for each SCODMEDCOM element it reads.
            Me.sCODMEDCOMFieldSpecified = value
        End Set
    End Property

    '''<remarks/>
    Public Property SCODCIF() As String
        Get
            Return Me.sCODCIFField
        End Get
        Set(ByVal value As String)
            Me.sCODCIFField = value
        End Set
    End Property

    '''<remarks/>
    Public Property SCODGEN() As String
        Get
            Return Me.sCODGENField
        End Get
        Set(ByVal value As String)
            Me.sCODGENField = value
        End Set
    End Property

    '''<remarks/>
    Public Property SDESENTIDAD() As String
        Get
            Return Me.sDESENTIDADField
        End Get
        Set(ByVal value As String)
            Me.sDESENTIDADField = value
        End Set
    End Property

    '''<remarks/>
    Public Property SDESCALLE() As String
        Get
            Return Me.sDESCALLEField
        End Get
        Set(ByVal value As String)
            Me.sDESCALLEField = value
        End Set
    End Property

    '''<remarks/>
    Public Property SDESPOBLACION() As String
        Get
            Return Me.sDESPOBLACIONField
        End Get
        Set(ByVal value As String)
            Me.sDESPOBLACIONField = value
        End Set
    End Property

    '''<remarks/>
    Public Property SCODPROVINCIA() As String
        Get
            Return Me.sCODPROVINCIAField
        End Get
        Set(ByVal value As String)
            Me.sCODPROVINCIAField = value
        End Set
    End Property

    '''<remarks/>
    Public Property SCODPOSTAL() As String
        Get
            Return Me.sCODPOSTALField
        End Get
        Set(ByVal value As String)
            Me.sCODPOSTALField = value
        End Set
    End Property

    '''<remarks/>
    Public Property NVALTFNO() As String
        Get
            Return Me.nVALTFNOField
        End Get
        Set(ByVal value As String)
            Me.nVALTFNOField = value
        End Set
    End Property

    '''<remarks/>
    Public Property NVALFAX() As String
        Get
            Return Me.nVALFAXField
        End Get
        Set(ByVal value As String)
            Me.nVALFAXField = value
        End Set
    End Property

    '''<remarks/>
    Public Property NVALMOVIL() As String
        Get
            Return Me.nVALMOVILField
        End Get
        Set(ByVal value As String)
            Me.nVALMOVILField = value
        End Set
    End Property

    '''<remarks/>
    Public Property SDESEMAIL() As String
        Get
            Return Me.sDESEMAILField
        End Get
        Set(ByVal value As String)
            Me.sDESEMAILField = value
        End Set
    End Property

    '''<remarks/>
    Public Property SDESDOMINIO() As String
        Get
            Return Me.sDESDOMINIOField
        End Get
        Set(ByVal value As String)
            Me.sDESDOMINIOField = value
        End Set
    End Property

    '''<remarks/>
    Public Property BLNGRUPO() As Boolean
        Get
            Return Me.bLNGRUPOField
        End Get
        Set(ByVal value As Boolean)
            ' Assigning the Boolean value leaves BLNGRUPOSpecified unchanged, so True assigned
            ' alone is still not written.
            Me.bLNGRUPOField = value
        End Set
    End Property

    '''<remarks/>
    <System.Xml.Serialization.XmlIgnoreAttribute()>
    Public Property BLNGRUPOSpecified() As Boolean
        Get
            Return Me.bLNGRUPOFieldSpecified
        End Get
        Set(ByVal value As Boolean)
            Me.bLNGRUPOFieldSpecified = value
        End Set
    End Property

    '''<remarks/>
    Public Property SDESGRUPO() As String
        Get
            Return Me.sDESGRUPOField
        End Get
        Set(ByVal value As String)
            Me.sDESGRUPOField = value
        End Set
    End Property

    '''<remarks/>
    Public Property SDESGRUPODOMICILIO() As String
        Get
            Return Me.sDESGRUPODOMICILIOField
        End Get
        Set(ByVal value As String)
            Me.sDESGRUPODOMICILIOField = value
        End Set
    End Property

    '''<remarks/>
    Public Property SDESGRUPOPOBLACION() As String
        Get
            Return Me.sDESGRUPOPOBLACIONField
        End Get
        Set(ByVal value As String)
            Me.sDESGRUPOPOBLACIONField = value
        End Set
    End Property

    '''<remarks/>
    Public Property SCODGRUPOPROVINCIA() As String
        Get
            Return Me.sCODGRUPOPROVINCIAField
        End Get
        Set(ByVal value As String)
            Me.sCODGRUPOPROVINCIAField = value
        End Set
    End Property

    '''<remarks/>
    Public Property SCODGRUPOCODPOSTAL() As String
        Get
            Return Me.sCODGRUPOCODPOSTALField
        End Get
        Set(ByVal value As String)
            Me.sCODGRUPOCODPOSTALField = value
        End Set
    End Property

    '''<remarks/>
    Public Property SCODGRUPOCODPAIS() As String
        Get
            Return Me.sCODGRUPOCODPAISField
        End Get
        Set(ByVal value As String)
            Me.sCODGRUPOCODPAISField = value
        End Set
    End Property

    '''<remarks/>
    <System.ComponentModel.DefaultValueAttribute(GetType(Long), "0")>
    Public Property NVALGRUPOENT() As Long
        Get
            ' DefaultValue(0) makes the serializer compare the current value with 0 before
            ' writing; an equal value produces no element.
            Return Me.nVALGRUPOENTField
        End Get
        Set(ByVal value As Long)
            ' Assigning 0 here makes the element disappear from the output because of the
            ' DefaultValue attribute. Any other value, such as 7, is written as 7.
            Me.nVALGRUPOENTField = value
        End Set
    End Property

    '''<remarks/>
    Public Property SDESGRUPOCONTROL() As String
        Get
            Return Me.sDESGRUPOCONTROLField
        End Get
        Set(ByVal value As String)
            Me.sDESGRUPOCONTROLField = value
        End Set
    End Property

    '''<remarks/>
    Public Property SDESRLEGAL() As String
        Get
            Return Me.sDESRLEGALField
        End Get
        Set(ByVal value As String)
            Me.sDESRLEGALField = value
        End Set
    End Property

    '''<remarks/>
    Public Property SDESENTIDAD1() As String
        Get
            Return Me.sDESENTIDAD1Field
        End Get
        Set(ByVal value As String)
            Me.sDESENTIDAD1Field = value
        End Set
    End Property

    '''<remarks/>
    Public Property SDESCARGORLEGAL() As String
        Get
            Return Me.sDESCARGORLEGALField
        End Get
        Set(ByVal value As String)
            Me.sDESCARGORLEGALField = value
        End Set
    End Property

    '''<remarks/>
    Public Property NVALCSOCIAL() As Decimal
        Get
            Return Me.nVALCSOCIALField
        End Get
        Set(ByVal value As Decimal)
            ' Storing 0 here with NVALCSOCIALSpecified True still writes an element with the text
            ' 0; only the flag decides whether the element is present.
            Me.nVALCSOCIALField = value
        End Set
    End Property

    '''<remarks/>
    <System.Xml.Serialization.XmlIgnoreAttribute()>
    Public Property NVALCSOCIALSpecified() As Boolean
        Get
            Return Me.nVALCSOCIALFieldSpecified
        End Get
        Set(ByVal value As Boolean)
            ' The serializer sets this to True when it reads an NVALCSOCIAL element and leaves it
            ' False when the element is missing.
            Me.nVALCSOCIALFieldSpecified = value
        End Set
    End Property

    '''<remarks/>
    Public Property SDESENTPOLIZA() As String
        Get
            Return Me.sDESENTPOLIZAField
        End Get
        Set(ByVal value As String)
            Me.sDESENTPOLIZAField = value
        End Set
    End Property

    '''<remarks/>
    Public Property NVALCUANTIAPOLIZA() As Decimal
        Get
            Return Me.nVALCUANTIAPOLIZAField
        End Get
        Set(ByVal value As Decimal)
            Me.nVALCUANTIAPOLIZAField = value
        End Set
    End Property

    '''<remarks/>
    <System.Xml.Serialization.XmlIgnoreAttribute()>
    Public Property NVALCUANTIAPOLIZASpecified() As Boolean
        Get
            Return Me.nVALCUANTIAPOLIZAFieldSpecified
        End Get
        Set(ByVal value As Boolean)
            Me.nVALCUANTIAPOLIZAFieldSpecified = value
        End Set
    End Property

    '''<remarks/>
    Public Property NVALLIMITEPOLIZA() As Decimal
        Get
            Return Me.nVALLIMITEPOLIZAField
        End Get
        Set(ByVal value As Decimal)
            Me.nVALLIMITEPOLIZAField = value
        End Set
    End Property

    '''<remarks/>
    <System.Xml.Serialization.XmlIgnoreAttribute()>
    Public Property NVALLIMITEPOLIZASpecified() As Boolean
        Get
            Return Me.nVALLIMITEPOLIZAFieldSpecified
        End Get
        Set(ByVal value As Boolean)
            Me.nVALLIMITEPOLIZAFieldSpecified = value
        End Set
    End Property

    '''<remarks/>
    Public Property DFECINIPOLIZA() As Date
        Get
            Return Me.dFECINIPOLIZAField
        End Get
        Set(ByVal value As Date)
            ' The Date is kept exactly as assigned, including its Kind, which later decides
            ' whether the written text carries an offset.
            Me.dFECINIPOLIZAField = value
        End Set
    End Property

    '''<remarks/>
    <System.Xml.Serialization.XmlIgnoreAttribute()>
    Public Property DFECINIPOLIZASpecified() As Boolean
        Get
            Return Me.dFECINIPOLIZAFieldSpecified
        End Get
        Set(ByVal value As Boolean)
            Me.dFECINIPOLIZAFieldSpecified = value
        End Set
    End Property

    '''<remarks/>
    Public Property DFECFINPOLIZA() As Date
        Get
            Return Me.dFECFINPOLIZAField
        End Get
        Set(ByVal value As Date)
            Me.dFECFINPOLIZAField = value
        End Set
    End Property

    '''<remarks/>
    <System.Xml.Serialization.XmlIgnoreAttribute()>
    Public Property DFECFINPOLIZASpecified() As Boolean
        Get
            Return Me.dFECFINPOLIZAFieldSpecified
        End Get
        Set(ByVal value As Boolean)
            Me.dFECFINPOLIZAFieldSpecified = value
        End Set
    End Property

    '''<remarks/>
    Public Property BLNFCOPCN() As Boolean
        Get
            Return Me.bLNFCOPCNField
        End Get
        Set(ByVal value As Boolean)
            ' These four Booleans lack a Specified companion, so after a read, False cannot be
            ' told apart from absent: a missing element also leaves False.
            Me.bLNFCOPCNField = value
        End Set
    End Property

    '''<remarks/>
    Public Property BLNFCOPCS() As Boolean
        Get
            Return Me.bLNFCOPCSField
        End Get
        Set(ByVal value As Boolean)
            Me.bLNFCOPCSField = value
        End Set
    End Property

    '''<remarks/>
    Public Property BLNFCOINS() As Boolean
        Get
            Return Me.bLNFCOINSField
        End Get
        Set(ByVal value As Boolean)
            Me.bLNFCOINSField = value
        End Set
    End Property

    '''<remarks/>
    Public Property BLNFCOINN() As Boolean
        Get
            Return Me.bLNFCOINNField
        End Get
        Set(ByVal value As Boolean)
            Me.bLNFCOINNField = value
        End Set
    End Property

    '''<remarks/>
    Public Property SDESNFAVALENTIDAD() As String
        Get
            Return Me.sDESNFAVALENTIDADField
        End Get
        Set(ByVal value As String)
            Me.sDESNFAVALENTIDADField = value
        End Set
    End Property

    '''<remarks/>
    Public Property NVALNFAVAL() As Decimal
        Get
            Return Me.nVALNFAVALField
        End Get
        Set(ByVal value As Decimal)
            ' Without NVALNFAVALSpecified set to True, this amount is dropped from the output
            ' whatever its value.
            Me.nVALNFAVALField = value
        End Set
    End Property

    '''<remarks/>
    <System.Xml.Serialization.XmlIgnoreAttribute()>
    Public Property NVALNFAVALSpecified() As Boolean
        Get
            Return Me.nVALNFAVALFieldSpecified
        End Get
        Set(ByVal value As Boolean)
            Me.nVALNFAVALFieldSpecified = value
        End Set
    End Property

    '''<remarks/>
    Public Property SDESNFSEGENTIDAD() As String
        Get
            Return Me.sDESNFSEGENTIDADField
        End Get
        Set(ByVal value As String)
            Me.sDESNFSEGENTIDADField = value
        End Set
    End Property

    '''<remarks/>
    Public Property NVALNFASEG() As Decimal
        Get
            Return Me.nVALNFASEGField
        End Get
        Set(ByVal value As Decimal)
            Me.nVALNFASEGField = value
        End Set
    End Property

    '''<remarks/>
    <System.Xml.Serialization.XmlIgnoreAttribute()>
    Public Property NVALNFASEGSpecified() As Boolean
        Get
            Return Me.nVALNFASEGFieldSpecified
        End Get
        Set(ByVal value As Boolean)
            Me.nVALNFASEGFieldSpecified = value
        End Set
    End Property
End Class

'''<remarks/>
<Serializable(),
 System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0"),
 System.Diagnostics.DebuggerStepThroughAttribute(),
 System.ComponentModel.DesignerCategoryAttribute("code"),
 System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True)>
Public Class DEC_ANUAL_DE_CORREDORESD_MOD00_DATOS_COMPLEMENTARIOS
    Inherits Object

    ''' <summary>
    ''' Each record class repeats this Date and String pair at its top. They are separate fields per
    ''' instance, and nothing copies them from, or checks them against, the same pair in another
    ''' record.
    ''' </summary>
    Private tRIMESTREField As Date

    Private cLAVEField As String

    ''' <summary>
    ''' This Boolean has no Specified flag, so it is always written, as false unless set.
    ''' </summary>
    Private bLNEXCLUSIVIDADField As Boolean

    ''' <summary>
    ''' This Short has no Specified flag, so it is always written, as 0 when unset. XML values
    ''' outside the Short range fail deserialization.
    ''' </summary>
    Private nCODMETODOCALCULOField As Short

    Private bLNAPLICACOEFICIENTEField As Boolean

    ''' <summary>
    ''' The three Decimal fields with flags are stored independently, and no member here derives one
    ''' from another. A caller that needs them consistent must compute them before assigning.
    ''' </summary>
    Private nVALDEDICADOField As Decimal

    Private nVALDEDICADOFieldSpecified As Boolean

    Private nVALTOTALDEDICADOField As Decimal

    Private nVALTOTALDEDICADOFieldSpecified As Boolean

    ''' <summary>
    ''' For example, 0.25 with the flag True writes 0.25, and with the flag False writes nothing. A
    ''' reader of that output then gets 0 with the flag False.
    ''' </summary>
    Private nVALCOEFICIENTEField As Decimal

    Private nVALCOEFICIENTEFieldSpecified As Boolean

    Private sNOMAPEField As String

    ''' <summary>
    ''' This is typed String, so the text goes out exactly as assigned, with no numeric parsing.
    ''' </summary>
    Private nVALTFNOField As String

    '''<remarks/>
    Public Property TRIMESTRE() As Date
        Get
            Return Me.tRIMESTREField
        End Get
        Set(ByVal value As Date)
            Me.tRIMESTREField = value
        End Set
    End Property

    '''<remarks/>
    Public Property CLAVE() As String
        Get
            Return Me.cLAVEField
        End Get
        Set(ByVal value As String)
            Me.cLAVEField = value
        End Set
    End Property

    '''<remarks/>
    Public Property BLNEXCLUSIVIDAD() As Boolean
        Get
            Return Me.bLNEXCLUSIVIDADField
        End Get
        Set(ByVal value As Boolean)
            Me.bLNEXCLUSIVIDADField = value
        End Set
    End Property

    '''<remarks/>
    Public Property NCODMETODOCALCULO() As Short
        Get
            Return Me.nCODMETODOCALCULOField
        End Get
        Set(ByVal value As Short)
            Me.nCODMETODOCALCULOField = value
        End Set
    End Property

    '''<remarks/>
    Public Property BLNAPLICACOEFICIENTE() As Boolean
        Get
            Return Me.bLNAPLICACOEFICIENTEField
        End Get
        Set(ByVal value As Boolean)
            Me.bLNAPLICACOEFICIENTEField = value
        End Set
    End Property

    '''<remarks/>
    Public Property NVALDEDICADO() As Decimal
        Get
            Return Me.nVALDEDICADOField
        End Get
        Set(ByVal value As Decimal)
            ' Assigning the amount does not set NVALDEDICADOSpecified. The output includes the
            ' amount only after the flag is also set True.
            Me.nVALDEDICADOField = value
        End Set
    End Property

    '''<remarks/>
    <System.Xml.Serialization.XmlIgnoreAttribute()>
    Public Property NVALDEDICADOSpecified() As Boolean
        Get
            Return Me.nVALDEDICADOFieldSpecified
        End Get
        Set(ByVal value As Boolean)
            ' The serializer sets this True when it reads the NVALDEDICADO element.
            Me.nVALDEDICADOFieldSpecified = value
        End Set
    End Property

    '''<remarks/>
    Public Property NVALTOTALDEDICADO() As Decimal
        Get
            Return Me.nVALTOTALDEDICADOField
        End Get
        Set(ByVal value As Decimal)
            Me.nVALTOTALDEDICADOField = value
        End Set
    End Property

    '''<remarks/>
    <System.Xml.Serialization.XmlIgnoreAttribute()>
    Public Property NVALTOTALDEDICADOSpecified() As Boolean
        Get
            Return Me.nVALTOTALDEDICADOFieldSpecified
        End Get
        Set(ByVal value As Boolean)
            Me.nVALTOTALDEDICADOFieldSpecified = value
        End Set
    End Property

    '''<remarks/>
    Public Property NVALCOEFICIENTE() As Decimal
        Get
            Return Me.nVALCOEFICIENTEField
        End Get
        Set(ByVal value As Decimal)
            Me.nVALCOEFICIENTEField = value
        End Set
    End Property

    '''<remarks/>
    <System.Xml.Serialization.XmlIgnoreAttribute()>
    Public Property NVALCOEFICIENTESpecified() As Boolean
        Get
            Return Me.nVALCOEFICIENTEFieldSpecified
        End Get
        Set(ByVal value As Boolean)
            Me.nVALCOEFICIENTEFieldSpecified = value
        End Set
    End Property

    '''<remarks/>
    Public Property SNOMAPE() As String
        Get
            Return Me.sNOMAPEField
        End Get
        Set(ByVal value As String)
            ' Nothing trims or validates this string before it is written; any length is accepted.
            Me.sNOMAPEField = value
        End Set
    End Property

    '''<remarks/>
    Public Property NVALTFNO() As String
        Get
            Return Me.nVALTFNOField
        End Get
        Set(ByVal value As String)
            Me.nVALTFNOField = value
        End Set
    End Property
End Class

'''<remarks/>
<Serializable(),
 System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0"),
 System.Diagnostics.DebuggerStepThroughAttribute(),
 System.ComponentModel.DesignerCategoryAttribute("code"),
 System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True)>
Public Class DEC_ANUAL_DE_CORREDORESD_MOD02_SOCIO
    Inherits Object

    ''' <summary>
    ''' This record has no Specified flags at all. Every value-type member is written on each
    ''' serialization, and strings are omitted only when they are Nothing.
    ''' </summary>
    Private tRIMESTREField As Date

    Private cLAVEField As String

    ''' <summary>
    ''' The identifying string and the type-code string below are independent. Nothing checks that
    ''' the code matches the form of the identifier.
    ''' </summary>
    Private sCODCIFSOCIOField As String

    Private sCODTIPODOCUMENTOField As String

    Private sDESSOCIOField As String

    Private sCODGENField As String

    ''' <summary>
    ''' This Decimal has no Specified flag, so it is always written, as 0 when unset. There is no
    ''' range check, so any Decimal, negative included, is stored and written.
    ''' </summary>
    Private nRATPARTICIPACIONField As Decimal

    ''' <summary>
    ''' This Date is always written and is DateTime.MinValue if never set, so an unset value cannot
    ''' be told apart from that date.
    ''' </summary>
    Private dFECALTAField As Date

    ''' <summary>
    ''' This string is written only when it is not Nothing; an empty string yields an empty element.
    ''' </summary>
    Private sCODACTField As String

    '''<remarks/>
    Public Property TRIMESTRE() As Date
        Get
            Return Me.tRIMESTREField
        End Get
        Set(ByVal value As Date)
            Me.tRIMESTREField = value
        End Set
    End Property

    '''<remarks/>
    Public Property CLAVE() As String
        Get
            Return Me.cLAVEField
        End Get
        Set(ByVal value As String)
            Me.cLAVEField = value
        End Set
    End Property

    '''<remarks/>
    Public Property SCODCIFSOCIO() As String
        Get
            Return Me.sCODCIFSOCIOField
        End Get
        Set(ByVal value As String)
            Me.sCODCIFSOCIOField = value
        End Set
    End Property

    '''<remarks/>
    Public Property SCODTIPODOCUMENTO() As String
        Get
            Return Me.sCODTIPODOCUMENTOField
        End Get
        Set(ByVal value As String)
            Me.sCODTIPODOCUMENTOField = value
        End Set
    End Property

    '''<remarks/>
    Public Property SDESSOCIO() As String
        Get
            Return Me.sDESSOCIOField
        End Get
        Set(ByVal value As String)
            Me.sDESSOCIOField = value
        End Set
    End Property

    '''<remarks/>
    Public Property SCODGEN() As String
        Get
            Return Me.sCODGENField
        End Get
        Set(ByVal value As String)
            Me.sCODGENField = value
        End Set
    End Property

    '''<remarks/>
    Public Property NRATPARTICIPACION() As Decimal
        Get
            Return Me.nRATPARTICIPACIONField
        End Get
        Set(ByVal value As Decimal)
            ' The setter keeps the full Decimal scale, so 12.500 is written back as 12.500.
            Me.nRATPARTICIPACIONField = value
        End Set
    End Property

    '''<remarks/>
    Public Property DFECALTA() As Date
        Get
            Return Me.dFECALTAField
        End Get
        Set(ByVal value As Date)
            Me.dFECALTAField = value
        End Set
    End Property

    '''<remarks/>
    Public Property SCODACT() As String
        Get
            Return Me.sCODACTField
        End Get
        Set(ByVal value As String)
            Me.sCODACTField = value
        End Set
    End Property
End Class

'''<remarks/>
<Serializable(),
 System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0"),
 System.Diagnostics.DebuggerStepThroughAttribute(),
 System.ComponentModel.DesignerCategoryAttribute("code"),
 System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True)>
Public Class DEC_ANUAL_DE_CORREDORESD_MOD02_ADMIN_DIRECCION
    Inherits Object

    ''' <summary>
    ''' As in the other records, this Date and String pair belongs to this instance only and is not
    ''' linked to any other record.
    ''' </summary>
    Private tRIMESTREField As Date

    Private cLAVEField As String

    ''' <summary>
    ''' The code strings in this record are free text to the serializer, with no lookup or
    ''' validation against a list of allowed values.
    ''' </summary>
    Private sCODCIFADMINField As String

    Private sCODTIPODOCUMENTOField As String

    Private sCODCARGOField As String

    Private sCODTIPOORGANOField As String

    Private sCODGENField As String

    Private sDESADMINField As String

    ''' <summary>
    ''' This Date has no Specified flag, so it is written even if never set, as DateTime.MinValue.
    ''' </summary>
    Private dFECALTAField As Date

    '''<remarks/>
    Public Property TRIMESTRE() As Date
        Get
            Return Me.tRIMESTREField
        End Get
        Set(ByVal value As Date)
            Me.tRIMESTREField = value
        End Set
    End Property

    '''<remarks/>
    Public Property CLAVE() As String
        Get
            Return Me.cLAVEField
        End Get
        Set(ByVal value As String)
            Me.cLAVEField = value
        End Set
    End Property

    '''<remarks/>
    Public Property SCODCIFADMIN() As String
        Get
            Return Me.sCODCIFADMINField
        End Get
        Set(ByVal value As String)
            Me.sCODCIFADMINField = value
        End Set
    End Property

    '''<remarks/>
    Public Property SCODTIPODOCUMENTO() As String
        Get
            Return Me.sCODTIPODOCUMENTOField
        End Get
        Set(ByVal value As String)
            Me.sCODTIPODOCUMENTOField = value
        End Set
    End Property

    '''<remarks/>
    Public Property SCODCARGO() As String
        Get
            Return Me.sCODCARGOField
        End Get
        Set(ByVal value As String)
            Me.sCODCARGOField = value
        End Set
    End Property

    '''<remarks/>
    Public Property SCODTIPOORGANO() As String
        Get
            Return Me.sCODTIPOORGANOField
        End Get
        Set(ByVal value As String)
            Me.sCODTIPOORGANOField = value
        End Set
    End Property

    '''<remarks/>
    Public Property SCODGEN() As String
        Get
            Return Me.sCODGENField
        End Get
        Set(ByVal value As String)
            Me.sCODGENField = value
        End Set
    End Property

    '''<remarks/>
    Public Property SDESADMIN() As String
        Get
            Return Me.sDESADMINField
        End Get
        Set(ByVal value As String)
            Me.sDESADMINField = value
        End Set
    End Property

    '''<remarks/>
    Public Property DFECALTA() As Date
        Get
            Return Me.dFECALTAField
        End Get
        Set(ByVal value As Date)
            Me.dFECALTAField = value
        End Set
    End Property
End Class

'''<remarks/>
<Serializable(),
 System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0"),
 System.Diagnostics.DebuggerStepThroughAttribute(),
 System.ComponentModel.DesignerCategoryAttribute("code"),
 System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True)>
Public Class DEC_ANUAL_DE_CORREDORESD_MOD01_02_IBAN
    Inherits Object

    Private tRIMESTREField As Date

    Private cLAVEField As String

    ''' <summary>
    ''' These are six independent String slots. The class does not require them to be filled in
    ''' order, so slot 3 can hold text while slots 1 and 2 are Nothing, in which case only the slot
    ''' 3 element is written.
    ''' </summary>
    Private sCUENTAIBAN1Field As String

    Private sCUENTAIBAN2Field As String

    Private sCUENTAIBAN3Field As String

    Private sCUENTAIBAN4Field As String

    Private sCUENTAIBAN5Field As String

    ''' <summary>
    ''' No member checks the format or length of any slot; the text is written verbatim.
    ''' </summary>
    Private sCUENTAIBAN6Field As String

    '''<remarks/>
    Public Property TRIMESTRE() As Date
        Get
            Return Me.tRIMESTREField
        End Get
        Set(ByVal value As Date)
            Me.tRIMESTREField = value
        End Set
    End Property

    '''<remarks/>
    Public Property CLAVE() As String
        Get
            Return Me.cLAVEField
        End Get
        Set(ByVal value As String)
            Me.cLAVEField = value
        End Set
    End Property

    '''<remarks/>
    Public Property SCUENTAIBAN1() As String
        Get
            Return Me.sCUENTAIBAN1Field
        End Get
        Set(ByVal value As String)
            Me.sCUENTAIBAN1Field = value
        End Set
    End Property

    '''<remarks/>
    Public Property SCUENTAIBAN2() As String
        Get
            Return Me.sCUENTAIBAN2Field
        End Get
        Set(ByVal value As String)
            Me.sCUENTAIBAN2Field = value
        End Set
    End Property

    '''<remarks/>
    Public Property SCUENTAIBAN3() As String
        Get
            Return Me.sCUENTAIBAN3Field
        End Get
        Set(ByVal value As String)
            Me.sCUENTAIBAN3Field = value
        End Set
    End Property

    '''<remarks/>
    Public Property SCUENTAIBAN4() As String
        Get
            Return Me.sCUENTAIBAN4Field
        End Get
        Set(ByVal value As String)
            Me.sCUENTAIBAN4Field = value
        End Set
    End Property

    '''<remarks/>
    Public Property SCUENTAIBAN5() As String
        Get
            Return Me.sCUENTAIBAN5Field
        End Get
        Set(ByVal value As String)
            Me.sCUENTAIBAN5Field = value
        End Set
    End Property

    '''<remarks/>
    Public Property SCUENTAIBAN6() As String
        Get
            Return Me.sCUENTAIBAN6Field
        End Get
        Set(ByVal value As String)
            Me.sCUENTAIBAN6Field = value
        End Set
    End Property
End Class

'''<remarks/>
<Serializable(),
 System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0"),
 System.Diagnostics.DebuggerStepThroughAttribute(),
 System.ComponentModel.DesignerCategoryAttribute("code"),
 System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True)>
Public Class DEC_ANUAL_DE_CORREDORESD_MOD1_MEDIOS_PERSONALES
    Inherits Object

    Private tRIMESTREField As Date

    Private cLAVEField As String

    ''' <summary>
    ''' This Short has no Specified flag, so it is always written, as 0 when unset.
    ''' </summary>
    Private nCODMEDIOField As Short

    ''' <summary>
    ''' From here on there are fifteen Decimal values, each paired with its own Specified flag, in
    ''' three groups of five that share the same suffix pattern. Every flag is independent, so any
    ''' subset of the values can be present in the XML.
    ''' </summary>
    Private nVALPERSONAL_HField As Decimal

    Private nVALPERSONAL_HFieldSpecified As Boolean

    Private nVALPERS_EDAD_HField As Decimal

    Private nVALPERS_EDAD_HFieldSpecified As Boolean

    Private nVALPERSONAL_MField As Decimal

    Private nVALPERSONAL_MFieldSpecified As Boolean

    Private nVALPERS_EDAD_MField As Decimal

    Private nVALPERS_EDAD_MFieldSpecified As Boolean

    Private nVALPERS_JField As Decimal

    Private nVALPERS_JFieldSpecified As Boolean

    ''' <summary>
    ''' Nothing computes one group from another or checks that they add up; each value is stored and
    ''' written exactly as assigned.
    ''' </summary>
    Private nVALAFECTO_HField As Decimal

    Private nVALAFECTO_HFieldSpecified As Boolean

    Private nVALAFEC_EDAD_HField As Decimal

    Private nVALAFEC_EDAD_HFieldSpecified As Boolean

    Private nVALAFECTO_MField As Decimal

    Private nVALAFECTO_MFieldSpecified As Boolean

    Private nVALAFEC_EDAD_MField As Decimal

    Private nVALAFEC_EDAD_MFieldSpecified As Boolean

    Private nVALAFEC_JField As Decimal

    Private nVALAFEC_JFieldSpecified As Boolean

    ''' <summary>
    ''' The third group follows the same pairing rules as the first two: a value is written only
    ''' when its flag is True.
    ''' </summary>
    Private nVALNOAFECTO_HField As Decimal

    Private nVALNOAFECTO_HFieldSpecified As Boolean

    Private nVALNOAFEC_EDAD_HField As Decimal

    Private nVALNOAFEC_EDAD_HFieldSpecified As Boolean

    Private nVALNOAFECTO_MField As Decimal

    Private nVALNOAFECTO_MFieldSpecified As Boolean

    Private nVALNOAFEC_EDAD_MField As Decimal

    Private nVALNOAFEC_EDAD_MFieldSpecified As Boolean

    Private nVALNOAFEC_JField As Decimal

    ''' <summary>
    ''' This is the last flag of the record. As with the others, the serializer sets it True on read
    ''' only if the NVALNOAFEC_J element is present.
    ''' </summary>
    Private nVALNOAFEC_JFieldSpecified As Boolean

    '''<remarks/>
    Public Property TRIMESTRE() As Date
        Get
            Return Me.tRIMESTREField
        End Get
        Set(ByVal value As Date)
            Me.tRIMESTREField = value
        End Set
    End Property

    '''<remarks/>
    Public Property CLAVE() As String
        Get
            Return Me.cLAVEField
        End Get
        Set(ByVal value As String)
            Me.cLAVEField = value
        End Set
    End Property

    '''<remarks/>
    Public Property NCODMEDIO() As Short
        Get
            Return Me.nCODMEDIOField
        End Get
        Set(ByVal value As Short)
            Me.nCODMEDIOField = value
        End Set
    End Property

    '''<remarks/>
    Public Property NVALPERSONAL_H() As Decimal
        Get
            Return Me.nVALPERSONAL_HField
        End Get
        Set(ByVal value As Decimal)
            ' Setting this count alone does not make it appear in the output;
            ' NVALPERSONAL_HSpecified must also be True.
            Me.nVALPERSONAL_HField = value
        End Set
    End Property

    '''<remarks/>
    <System.Xml.Serialization.XmlIgnoreAttribute()>
    Public Property NVALPERSONAL_HSpecified() As Boolean
        Get
            Return Me.nVALPERSONAL_HFieldSpecified
        End Get
        Set(ByVal value As Boolean)
            ' XmlIgnore keeps this flag out of the XML, and the serializer pairs it with
            ' NVALPERSONAL_H by name.
            Me.nVALPERSONAL_HFieldSpecified = value
        End Set
    End Property

    '''<remarks/>
    Public Property NVALPERS_EDAD_H() As Decimal
        Get
            Return Me.nVALPERS_EDAD_HField
        End Get
        Set(ByVal value As Decimal)
            Me.nVALPERS_EDAD_HField = value
        End Set
    End Property

    '''<remarks/>
    <System.Xml.Serialization.XmlIgnoreAttribute()>
    Public Property NVALPERS_EDAD_HSpecified() As Boolean
        Get
            Return Me.nVALPERS_EDAD_HFieldSpecified
        End Get
        Set(ByVal value As Boolean)
            Me.nVALPERS_EDAD_HFieldSpecified = value
        End Set
    End Property

    '''<remarks/>
    Public Property NVALPERSONAL_M() As Decimal
        Get
            Return Me.nVALPERSONAL_MField
        End Get
        Set(ByVal value As Decimal)
            Me.nVALPERSONAL_MField = value
        End Set
    End Property

    '''<remarks/>
    <System.Xml.Serialization.XmlIgnoreAttribute()>
    Public Property NVALPERSONAL_MSpecified() As Boolean
        Get
            Return Me.nVALPERSONAL_MFieldSpecified
        End Get
        Set(ByVal value As Boolean)
            Me.nVALPERSONAL_MFieldSpecified = value
        End Set
    End Property

    '''<remarks/>
    Public Property NVALPERS_EDAD_M() As Decimal
        Get
            Return Me.nVALPERS_EDAD_MField
        End Get
        Set(ByVal value As Decimal)
            Me.nVALPERS_EDAD_MField = value
        End Set
    End Property

    '''<remarks/>
    <System.Xml.Serialization.XmlIgnoreAttribute()>
    Public Property NVALPERS_EDAD_MSpecified() As Boolean
        Get
            Return Me.nVALPERS_EDAD_MFieldSpecified
        End Get
        Set(ByVal value As Boolean)
            Me.nVALPERS_EDAD_MFieldSpecified = value
        End Set
    End Property

    '''<remarks/>
    Public Property NVALPERS_J() As Decimal
        Get
            Return Me.nVALPERS_JField
        End Get
        Set(ByVal value As Decimal)
            Me.nVALPERS_JField = value
        End Set
    End Property

    '''<remarks/>
    <System.Xml.Serialization.XmlIgnoreAttribute()>
    Public Property NVALPERS_JSpecified() As Boolean
        Get
            Return Me.nVALPERS_JFieldSpecified
        End Get
        Set(ByVal value As Boolean)
            Me.nVALPERS_JFieldSpecified = value
        End Set
    End Property

    '''<remarks/>
    Public Property NVALAFECTO_H() As Decimal
        Get
            Return Me.nVALAFECTO_HField
        End Get
        Set(ByVal value As Decimal)
            Me.nVALAFECTO_HField = value
        End Set
    End Property

    '''<remarks/>
    <System.Xml.Serialization.XmlIgnoreAttribute()>
    Public Property NVALAFECTO_HSpecified() As Boolean
        Get
            Return Me.nVALAFECTO_HFieldSpecified
        End Get
        Set(ByVal value As Boolean)
            Me.nVALAFECTO_HFieldSpecified = value
        End Set
    End Property

    '''<remarks/>
    Public Property NVALAFEC_EDAD_H() As Decimal
        Get
            Return Me.nVALAFEC_EDAD_HField
        End Get
        Set(ByVal value As Decimal)
            Me.nVALAFEC_EDAD_HField = value
        End Set
    End Property

    '''<remarks/>
    <System.Xml.Serialization.XmlIgnoreAttribute()>
    Public Property NVALAFEC_EDAD_HSpecified() As Boolean
        Get
            Return Me.nVALAFEC_EDAD_HFieldSpecified
        End Get
        Set(ByVal value As Boolean)
            Me.nVALAFEC_EDAD_HFieldSpecified = value
        End Set
    End Property

    '''<remarks/>
    Public Property NVALAFECTO_M() As Decimal
        Get
            Return Me.nVALAFECTO_MField
        End Get
        Set(ByVal value As Decimal)
            Me.nVALAFECTO_MField = value
        End Set
    End Property

    '''<remarks/>
    <System.Xml.Serialization.XmlIgnoreAttribute()>
    Public Property NVALAFECTO_MSpecified() As Boolean
        Get
            Return Me.nVALAFECTO_MFieldSpecified
        End Get
        Set(ByVal value As Boolean)
            Me.nVALAFECTO_MFieldSpecified = value
        End Set
    End Property

    '''<remarks/>
    Public Property NVALAFEC_EDAD_M() As Decimal
        Get
            Return Me.nVALAFEC_EDAD_MField
        End Get
        Set(ByVal value As Decimal)
            Me.nVALAFEC_EDAD_MField = value
        End Set
    End Property

    '''<remarks/>
    <System.Xml.Serialization.XmlIgnoreAttribute()>
    Public Property NVALAFEC_EDAD_MSpecified() As Boolean
        Get
            Return Me.nVALAFEC_EDAD_MFieldSpecified
        End Get
        Set(ByVal value As Boolean)
            Me.nVALAFEC_EDAD_MFieldSpecified = value
        End Set
    End Property

    '''<remarks/>
    Public Property NVALAFEC_J() As Decimal
        Get
            Return Me.nVALAFEC_JField
        End Get
        Set(ByVal value As Decimal)
            Me.nVALAFEC_JField = value
        End Set
    End Property

    '''<remarks/>
    <System.Xml.Serialization.XmlIgnoreAttribute()>
    Public Property NVALAFEC_JSpecified() As Boolean
        Get
            Return Me.nVALAFEC_JFieldSpecified
        End Get
        Set(ByVal value As Boolean)
            Me.nVALAFEC_JFieldSpecified = value
        End Set
    End Property

    '''<remarks/>
    Public Property NVALNOAFECTO_H() As Decimal
        Get
            Return Me.nVALNOAFECTO_HField
        End Get
        Set(ByVal value As Decimal)
            Me.nVALNOAFECTO_HField = value
        End Set
    End Property

    '''<remarks/>
    <System.Xml.Serialization.XmlIgnoreAttribute()>
    Public Property NVALNOAFECTO_HSpecified() As Boolean
        Get
            Return Me.nVALNOAFECTO_HFieldSpecified
        End Get
        Set(ByVal value As Boolean)
            Me.nVALNOAFECTO_HFieldSpecified = value
        End Set
    End Property

    '''<remarks/>
    Public Property NVALNOAFEC_EDAD_H() As Decimal
        Get
            Return Me.nVALNOAFEC_EDAD_HField
        End Get
        Set(ByVal value As Decimal)
            Me.nVALNOAFEC_EDAD_HField = value
        End Set
    End Property

    '''<remarks/>
    <System.Xml.Serialization.XmlIgnoreAttribute()>
    Public Property NVALNOAFEC_EDAD_HSpecified() As Boolean
        Get
            Return Me.nVALNOAFEC_EDAD_HFieldSpecified
        End Get
        Set(ByVal value As Boolean)
            Me.nVALNOAFEC_EDAD_HFieldSpecified = value
        End Set
    End Property

    '''<remarks/>
    Public Property NVALNOAFECTO_M() As Decimal
        Get
            Return Me.nVALNOAFECTO_MField
        End Get
        Set(ByVal value As Decimal)
            Me.nVALNOAFECTO_MField = value
        End Set
    End Property

    '''<remarks/>
    <System.Xml.Serialization.XmlIgnoreAttribute()>
    Public Property NVALNOAFECTO_MSpecified() As Boolean
        Get
            Return Me.nVALNOAFECTO_MFieldSpecified
        End Get
        Set(ByVal value As Boolean)
            Me.nVALNOAFECTO_MFieldSpecified = value
        End Set
    End Property

    '''<remarks/>
    Public Property NVALNOAFEC_EDAD_M() As Decimal
        Get
            Return Me.nVALNOAFEC_EDAD_MField
        End Get
        Set(ByVal value As Decimal)
            Me.nVALNOAFEC_EDAD_MField = value
        End Set
    End Property

    '''<remarks/>
    <System.Xml.Serialization.XmlIgnoreAttribute()>
    Public Property NVALNOAFEC_EDAD_MSpecified() As Boolean
        Get
            Return Me.nVALNOAFEC_EDAD_MFieldSpecified
        End Get
        Set(ByVal value As Boolean)
            Me.nVALNOAFEC_EDAD_MFieldSpecified = value
        End Set
    End Property

    '''<remarks/>
    Public Property NVALNOAFEC_J() As Decimal
        Get
            Return Me.nVALNOAFEC_JField
        End Get
        Set(ByVal value As Decimal)
            Me.nVALNOAFEC_JField = value
        End Set
    End Property

    '''<remarks/>
    <System.Xml.Serialization.XmlIgnoreAttribute()>
    Public Property NVALNOAFEC_JSpecified() As Boolean
        Get
            Return Me.nVALNOAFEC_JFieldSpecified
        End Get
        Set(ByVal value As Boolean)
            ' A flag left False, as on a freshly created instance, omits its value, so a new
            ' record serializes with none of the fifteen Decimal elements.
            Me.nVALNOAFEC_JFieldSpecified = value
        End Set
    End Property
End Class
