' Defines the root object of an XML document whose top element is DEC_ANUAL_DE_CORREDORES, for
' reading and writing with System.Xml.Serialization.XmlSerializer. Each private field backs one
' public property, and the serializer looks only at those public properties. Array properties
' become runs of repeated sibling elements with no wrapper element. Single-object properties
' become one child element each. No getter or setter holds any logic, so rules about which parts
' must appear, how often and with what content live in the child types, not in this class. In the
' output, elements follow the order of the public properties, not the order of these fields.
Option Strict Off
Option Explicit On

Imports System.Xml.Serialization

'''<remarks/>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0"),  _
 System.SerializableAttribute(),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ComponentModel.DesignerCategoryAttribute("code"),  _
 System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=true),  _
 System.Xml.Serialization.XmlRootAttribute("DEC_ANUAL_DE_CORREDORES", IsNullable:=false)>  _
Public Class DEC_ANUAL_DE_CORREDORES
    
    ''' <summary>
    ''' Array fields start as Nothing. Until a caller assigns an array, the matching property writes
    ''' no elements at all. An assigned empty array also writes none, so the written XML cannot tell
    ''' the two cases apart.
    ''' </summary>
    Private d_MOD01_02_DECLARACIONField() As DEC_ANUAL_DE_CORREDORESD_MOD01_02_DECLARACION
    
    ''' <summary>
    ''' A single-object field holds at most one child part. While it is Nothing the serializer
    ''' leaves that element out completely, because no IsNullable setting asks for an xsi:nil
    ''' element.
    ''' </summary>
    Private d_MOD00_DATOS_COMPLEMENTARIOSField As DEC_ANUAL_DE_CORREDORESD_MOD00_DATOS_COMPLEMENTARIOS
    
    ''' <summary>
    ''' This field is declared before the SOCIO and ADMIN_DIRECCION fields, but its property comes
    ''' after theirs. Only the property sequence shapes the XML, so moving fields changes nothing in
    ''' the output, while moving properties changes element order.
    ''' </summary>
    Private d_MOD01_02_IBANField() As DEC_ANUAL_DE_CORREDORESD_MOD01_02_IBAN
    
    Private d_MOD02_SOCIOField() As DEC_ANUAL_DE_CORREDORESD_MOD02_SOCIO
    
    Private d_MOD02_ADMIN_DIRECCIONField() As DEC_ANUAL_DE_CORREDORESD_MOD02_ADMIN_DIRECCION
    
    Private d_MOD1_MEDIOS_PERSONALESField() As DEC_ANUAL_DE_CORREDORESD_MOD1_MEDIOS_PERSONALES
    
    Private d_MOD1_MEDIOS_PERSONALES_AFECTOSField() As DEC_ANUAL_DE_CORREDORESD_MOD1_MEDIOS_PERSONALES_AFECTOS
    
    Private d_MOD1_SEDE_PROFESIONALField() As DEC_ANUAL_DE_CORREDORESD_MOD1_SEDE_PROFESIONAL
    
    Private d_MOD1_SUCURSALField() As DEC_ANUAL_DE_CORREDORESD_MOD1_SUCURSAL
    
    Private d_MOD1_MEDIOS_PERSONALES_EXTERNOSField() As DEC_ANUAL_DE_CORREDORESD_MOD1_MEDIOS_PERSONALES_EXTERNOS
    
    Private d_MOD1_HORAS_TRABAJADAS_EJERCICIOField() As DEC_ANUAL_DE_CORREDORESD_MOD1_HORAS_TRABAJADAS_EJERCICIO
    
    Private d_MOD12_ACTIVIDAD_EXTERNALIZADAField() As DEC_ANUAL_DE_CORREDORESD_MOD12_ACTIVIDAD_EXTERNALIZADA
    
    ''' <summary>
    ''' The complaint-related members mix shapes. This one and DIAS_RESOL_RECLAMACIONES are single
    ''' objects, while NUM_RECLAMACIONES between them is an array. The class therefore keeps many
    ''' NUM entries but at most one of each of the other two.
    ''' </summary>
    Private d_MOD12_DATOS_RECLAMACIONESField As DEC_ANUAL_DE_CORREDORESD_MOD12_DATOS_RECLAMACIONES
    
    Private d_MOD12_NUM_RECLAMACIONESField() As DEC_ANUAL_DE_CORREDORESD_MOD12_NUM_RECLAMACIONES
    
    Private d_MOD12_DIAS_RESOL_RECLAMACIONESField As DEC_ANUAL_DE_CORREDORESD_MOD12_DIAS_RESOL_RECLAMACIONES
    
    Private d_MOD211_DISTRIBUCION_CARTERAField() As DEC_ANUAL_DE_CORREDORESD_MOD211_DISTRIBUCION_CARTERA
    
    Private d_MOD211_VOL_TOTAL_X_ENTIDAD_ASEGURADORAField() As DEC_ANUAL_DE_CORREDORESD_MOD211_VOL_TOTAL_X_ENTIDAD_ASEGURADORA
    
    Private d_MOD211_POLIZAS_COLECTIVASField() As DEC_ANUAL_DE_CORREDORESD_MOD211_POLIZAS_COLECTIVAS
    
    Private d_MOD212_DISTRIBUCION_REASEGUROField() As DEC_ANUAL_DE_CORREDORESD_MOD212_DISTRIBUCION_REASEGURO
    
    Private d_MOD212_VOL_TOTAL_X_ENTIDAD_REASEGURADORAField() As DEC_ANUAL_DE_CORREDORESD_MOD212_VOL_TOTAL_X_ENTIDAD_REASEGURADORA
    
    Private d_MOD22_23_DISTRIBUCION_CARTERA_RAMOSField() As DEC_ANUAL_DE_CORREDORESD_MOD22_23_DISTRIBUCION_CARTERA_RAMOS
    
    Private d_MOD24_DISTRIBUCION_TERRITORIAL_CCAAField() As DEC_ANUAL_DE_CORREDORESD_MOD24_DISTRIBUCION_TERRITORIAL_CCAA
    
    Private d_MOD24_DISTRIBUCION_TERRITORIAL_EEEField() As DEC_ANUAL_DE_CORREDORESD_MOD24_DISTRIBUCION_TERRITORIAL_EEE
    
    Private d_MOD24_DISTRIBUCION_TERRITORIAL_3PField() As DEC_ANUAL_DE_CORREDORESD_MOD24_DISTRIBUCION_TERRITORIAL_3P
    
    Private d_MOD25_DISTRIBUCION_TERRITORIAL_CCAAField() As DEC_ANUAL_DE_CORREDORESD_MOD25_DISTRIBUCION_TERRITORIAL_CCAA
    
    Private d_MOD25_DISTRIBUCION_TERRITORIAL_EEEField() As DEC_ANUAL_DE_CORREDORESD_MOD25_DISTRIBUCION_TERRITORIAL_EEE
    
    Private d_MOD25_DISTRIBUCION_TERRITORIAL_3PField() As DEC_ANUAL_DE_CORREDORESD_MOD25_DISTRIBUCION_TERRITORIAL_3P
    
    Private d_MOD26_FONDOS_PLANES_PENSIONESField() As DEC_ANUAL_DE_CORREDORESD_MOD26_FONDOS_PLANES_PENSIONES
    
    ''' <summary>
    ''' The last five fields are all single objects. After all the repeated groups, the end of the
    ''' document carries at most one element of each of these kinds.
    ''' </summary>
    Private d_MOD31_32_INVERSIONField As DEC_ANUAL_DE_CORREDORESD_MOD31_32_INVERSION
    
    Private d_MOD31_INGRESOS_GASTOSField As DEC_ANUAL_DE_CORREDORESD_MOD31_INGRESOS_GASTOS
    
    Private d_MOD32_CUENTA_PERDIDASYGANANCIASField As DEC_ANUAL_DE_CORREDORESD_MOD32_CUENTA_PERDIDASYGANANCIAS
    
    Private d_MOD33_ACTIVOField As DEC_ANUAL_DE_CORREDORESD_MOD33_ACTIVO
    
    Private d_MOD33_PASIVOField As DEC_ANUAL_DE_CORREDORESD_MOD33_PASIVO
    
    '''<remarks/>
    <System.Xml.Serialization.XmlElementAttribute("D_MOD01_02_DECLARACION")>  _
    Public Property D_MOD01_02_DECLARACION() As DEC_ANUAL_DE_CORREDORESD_MOD01_02_DECLARACION()
        Get
            ' Getters return the stored array itself, not a copy. Changing an element through the
            ' result changes this object and the next serialized output.
            Return Me.d_MOD01_02_DECLARACIONField
        End Get
        Set
            ' Setters keep the caller's array reference without checking or copying it, and they
            ' accept Nothing, which leaves the element out. When reading, the serializer gathers
            ' every D_MOD01_02_DECLARACION element it meets into one array and assigns it here.
            Me.d_MOD01_02_DECLARACIONField = value
        End Set
    End Property
    
    '''<remarks/>
    Public Property D_MOD00_DATOS_COMPLEMENTARIOS() As DEC_ANUAL_DE_CORREDORESD_MOD00_DATOS_COMPLEMENTARIOS
        Get
            ' This property has no XmlElementAttribute, so its element name comes from the
            ' property name. Renaming the property therefore changes the XML tag it reads and
            ' writes.
            Return Me.d_MOD00_DATOS_COMPLEMENTARIOSField
        End Get
        Set
            ' Assigning here replaces the whole part at once. Nothing is merged with the earlier
            ' value, so fields set on the old object are lost unless the caller copies them
            ' across.
            Me.d_MOD00_DATOS_COMPLEMENTARIOSField = value
        End Set
    End Property
    
    '''<remarks/>
    <System.Xml.Serialization.XmlElementAttribute("D_MOD02_SOCIO")>  _
    Public Property D_MOD02_SOCIO() As DEC_ANUAL_DE_CORREDORESD_MOD02_SOCIO()
        Get
            ' The XmlElementAttribute names each repeated element explicitly. The string matches
            ' the property name, so the tag stays the same even if the property is renamed.
            Return Me.d_MOD02_SOCIOField
        End Get
        Set
            Me.d_MOD02_SOCIOField = value
        End Set
    End Property
    
    '''<remarks/>
    <System.Xml.Serialization.XmlElementAttribute("D_MOD02_ADMIN_DIRECCION")>  _
    Public Property D_MOD02_ADMIN_DIRECCION() As DEC_ANUAL_DE_CORREDORESD_MOD02_ADMIN_DIRECCION()
        Get
            Return Me.d_MOD02_ADMIN_DIRECCIONField
        End Get
        Set
            Me.d_MOD02_ADMIN_DIRECCIONField = value
        End Set
    End Property
    
    '''<remarks/>
    <System.Xml.Serialization.XmlElementAttribute("D_MOD01_02_IBAN")>  _
    Public Property D_MOD01_02_IBAN() As DEC_ANUAL_DE_CORREDORESD_MOD01_02_IBAN()
        Get
            ' In the written XML these elements follow the D_MOD02_ADMIN_DIRECCION run, matching
            ' the property sequence. Any reader or schema that expects a fixed sequence must look
            ' for them in that position.
            Return Me.d_MOD01_02_IBANField
        End Get
        Set
            Me.d_MOD01_02_IBANField = value
        End Set
    End Property
    
    '''<remarks/>
    <System.Xml.Serialization.XmlElementAttribute("D_MOD1_MEDIOS_PERSONALES")>  _
    Public Property D_MOD1_MEDIOS_PERSONALES() As DEC_ANUAL_DE_CORREDORESD_MOD1_MEDIOS_PERSONALES()
        Get
            ' The MOD1 array properties from here on are independent of one another, and nothing
            ' ties their lengths together. For example, three D_MOD1_MEDIOS_PERSONALES entries
            ' alongside two AFECTOS entries and zero EXTERNOS entries are accepted and written as
            ' they stand.
            Return Me.d_MOD1_MEDIOS_PERSONALESField
        End Get
        Set
            Me.d_MOD1_MEDIOS_PERSONALESField = value
        End Set
    End Property
    
    '''<remarks/>
    <System.Xml.Serialization.XmlElementAttribute("D_MOD1_MEDIOS_PERSONALES_AFECTOS")>  _
    Public Property D_MOD1_MEDIOS_PERSONALES_AFECTOS() As DEC_ANUAL_DE_CORREDORESD_MOD1_MEDIOS_PERSONALES_AFECTOS()
        Get
            Return Me.d_MOD1_MEDIOS_PERSONALES_AFECTOSField
        End Get
        Set
            Me.d_MOD1_MEDIOS_PERSONALES_AFECTOSField = value
        End Set
    End Property
    
    '''<remarks/>
    <System.Xml.Serialization.XmlElementAttribute("D_MOD1_SEDE_PROFESIONAL")>  _
    Public Property D_MOD1_SEDE_PROFESIONAL() As DEC_ANUAL_DE_CORREDORESD_MOD1_SEDE_PROFESIONAL()
        Get
            Return Me.d_MOD1_SEDE_PROFESIONALField
        End Get
        Set
            Me.d_MOD1_SEDE_PROFESIONALField = value
        End Set
    End Property
    
    '''<remarks/>
    <System.Xml.Serialization.XmlElementAttribute("D_MOD1_SUCURSAL")>  _
    Public Property D_MOD1_SUCURSAL() As DEC_ANUAL_DE_CORREDORESD_MOD1_SUCURSAL()
        Get
            ' The SUCURSAL and SEDE_PROFESIONAL arrays have separate element types. One kind of
            ' entry cannot be stored in the other's array; a caller must build the matching type
            ' for each.
            Return Me.d_MOD1_SUCURSALField
        End Get
        Set
            Me.d_MOD1_SUCURSALField = value
        End Set
    End Property
    
    '''<remarks/>
    <System.Xml.Serialization.XmlElementAttribute("D_MOD1_MEDIOS_PERSONALES_EXTERNOS")>  _
    Public Property D_MOD1_MEDIOS_PERSONALES_EXTERNOS() As DEC_ANUAL_DE_CORREDORESD_MOD1_MEDIOS_PERSONALES_EXTERNOS()
        Get
            Return Me.d_MOD1_MEDIOS_PERSONALES_EXTERNOSField
        End Get
        Set
            Me.d_MOD1_MEDIOS_PERSONALES_EXTERNOSField = value
        End Set
    End Property
    
    '''<remarks/>
    <System.Xml.Serialization.XmlElementAttribute("D_MOD1_HORAS_TRABAJADAS_EJERCICIO")>  _
    Public Property D_MOD1_HORAS_TRABAJADAS_EJERCICIO() As DEC_ANUAL_DE_CORREDORESD_MOD1_HORAS_TRABAJADAS_EJERCICIO()
        Get
            ' If a document holds no D_MOD1_HORAS_TRABAJADAS_EJERCICIO elements, reading leaves
            ' this property without entries. Callers should test for Nothing before taking Length
            ' or looping.
            Return Me.d_MOD1_HORAS_TRABAJADAS_EJERCICIOField
        End Get
        Set
            Me.d_MOD1_HORAS_TRABAJADAS_EJERCICIOField = value
        End Set
    End Property
    
    '''<remarks/>
    <System.Xml.Serialization.XmlElementAttribute("D_MOD12_ACTIVIDAD_EXTERNALIZADA")>  _
    Public Property D_MOD12_ACTIVIDAD_EXTERNALIZADA() As DEC_ANUAL_DE_CORREDORESD_MOD12_ACTIVIDAD_EXTERNALIZADA()
        Get
            Return Me.d_MOD12_ACTIVIDAD_EXTERNALIZADAField
        End Get
        Set
            Me.d_MOD12_ACTIVIDAD_EXTERNALIZADAField = value
        End Set
    End Property
    
    '''<remarks/>
    Public Property D_MOD12_DATOS_RECLAMACIONES() As DEC_ANUAL_DE_CORREDORESD_MOD12_DATOS_RECLAMACIONES
        Get
            ' This single object sits between two array properties. It produces one element at
            ' this point in the sequence, or none when it is Nothing.
            Return Me.d_MOD12_DATOS_RECLAMACIONESField
        End Get
        Set
            Me.d_MOD12_DATOS_RECLAMACIONESField = value
        End Set
    End Property
    
    '''<remarks/>
    <System.Xml.Serialization.XmlElementAttribute("D_MOD12_NUM_RECLAMACIONES")>  _
    Public Property D_MOD12_NUM_RECLAMACIONES() As DEC_ANUAL_DE_CORREDORESD_MOD12_NUM_RECLAMACIONES()
        Get
            Return Me.d_MOD12_NUM_RECLAMACIONESField
        End Get
        Set
            Me.d_MOD12_NUM_RECLAMACIONESField = value
        End Set
    End Property
    
    '''<remarks/>
    Public Property D_MOD12_DIAS_RESOL_RECLAMACIONES() As DEC_ANUAL_DE_CORREDORESD_MOD12_DIAS_RESOL_RECLAMACIONES
        Get
            ' As with the other single objects, assigning Nothing here drops the element from the
            ' next output. Nothing in this class marks it as required.
            Return Me.d_MOD12_DIAS_RESOL_RECLAMACIONESField
        End Get
        Set
            Me.d_MOD12_DIAS_RESOL_RECLAMACIONESField = value
        End Set
    End Property
    
    '''<remarks/>
    <System.Xml.Serialization.XmlElementAttribute("D_MOD211_DISTRIBUCION_CARTERA")>  _
    Public Property D_MOD211_DISTRIBUCION_CARTERA() As DEC_ANUAL_DE_CORREDORESD_MOD211_DISTRIBUCION_CARTERA()
        Get
            ' Reading a document with four D_MOD211_DISTRIBUCION_CARTERA elements yields a
            ' four-entry array here, indexed 0 to 3 in document order. Writing that array back
            ' emits the four elements in the same order.
            Return Me.d_MOD211_DISTRIBUCION_CARTERAField
        End Get
        Set
            Me.d_MOD211_DISTRIBUCION_CARTERAField = value
        End Set
    End Property
    
    '''<remarks/>
    <System.Xml.Serialization.XmlElementAttribute("D_MOD211_VOL_TOTAL_X_ENTIDAD_ASEGURADORA")>  _
    Public Property D_MOD211_VOL_TOTAL_X_ENTIDAD_ASEGURADORA() As DEC_ANUAL_DE_CORREDORESD_MOD211_VOL_TOTAL_X_ENTIDAD_ASEGURADORA()
        Get
            ' This array and the one for the REASEGURADORA groups have parallel names but distinct
            ' element types. Totals kept in one are not linked to, or checked against, totals in
            ' the other.
            Return Me.d_MOD211_VOL_TOTAL_X_ENTIDAD_ASEGURADORAField
        End Get
        Set
            Me.d_MOD211_VOL_TOTAL_X_ENTIDAD_ASEGURADORAField = value
        End Set
    End Property
    
    '''<remarks/>
    <System.Xml.Serialization.XmlElementAttribute("D_MOD211_POLIZAS_COLECTIVAS")>  _
    Public Property D_MOD211_POLIZAS_COLECTIVAS() As DEC_ANUAL_DE_CORREDORESD_MOD211_POLIZAS_COLECTIVAS()
        Get
            ' Each entry in this array is written as its own element. Two equal objects in the
            ' array are both written, because this class does not remove duplicates.
            Return Me.d_MOD211_POLIZAS_COLECTIVASField
        End Get
        Set
            Me.d_MOD211_POLIZAS_COLECTIVASField = value
        End Set
    End Property
    
    '''<remarks/>
    <System.Xml.Serialization.XmlElementAttribute("D_MOD212_DISTRIBUCION_REASEGURO")>  _
    Public Property D_MOD212_DISTRIBUCION_REASEGURO() As DEC_ANUAL_DE_CORREDORESD_MOD212_DISTRIBUCION_REASEGURO()
        Get
            Return Me.d_MOD212_DISTRIBUCION_REASEGUROField
        End Get
        Set
            Me.d_MOD212_DISTRIBUCION_REASEGUROField = value
        End Set
    End Property
    
    '''<remarks/>
    <System.Xml.Serialization.XmlElementAttribute("D_MOD212_VOL_TOTAL_X_ENTIDAD_REASEGURADORA")>  _
    Public Property D_MOD212_VOL_TOTAL_X_ENTIDAD_REASEGURADORA() As DEC_ANUAL_DE_CORREDORESD_MOD212_VOL_TOTAL_X_ENTIDAD_REASEGURADORA()
        Get
            ' Entries here are independent of the D_MOD212_DISTRIBUCION_REASEGURO array above. The
            ' class does not compare counts or sums between the two.
            Return Me.d_MOD212_VOL_TOTAL_X_ENTIDAD_REASEGURADORAField
        End Get
        Set
            Me.d_MOD212_VOL_TOTAL_X_ENTIDAD_REASEGURADORAField = value
        End Set
    End Property
    
    '''<remarks/>
    <System.Xml.Serialization.XmlElementAttribute("D_MOD22_23_DISTRIBUCION_CARTERA_RAMOS")>  _
    Public Property D_MOD22_23_DISTRIBUCION_CARTERA_RAMOS() As DEC_ANUAL_DE_CORREDORESD_MOD22_23_DISTRIBUCION_CARTERA_RAMOS()
        Get
            ' This one array stands in for both the 22 and 23 numbered groups in its name. Entries
            ' for either group go into the same array and are written in array order.
            Return Me.d_MOD22_23_DISTRIBUCION_CARTERA_RAMOSField
        End Get
        Set
            Me.d_MOD22_23_DISTRIBUCION_CARTERA_RAMOSField = value
        End Set
    End Property
    
    '''<remarks/>
    <System.Xml.Serialization.XmlElementAttribute("D_MOD24_DISTRIBUCION_TERRITORIAL_CCAA")>  _
    Public Property D_MOD24_DISTRIBUCION_TERRITORIAL_CCAA() As DEC_ANUAL_DE_CORREDORESD_MOD24_DISTRIBUCION_TERRITORIAL_CCAA()
        Get
            ' The six territorial arrays, three under MOD24 and three under MOD25, each have their
            ' own element type. Each property holds only arrays of its own type, even where two
            ' types look alike.
            Return Me.d_MOD24_DISTRIBUCION_TERRITORIAL_CCAAField
        End Get
        Set
            Me.d_MOD24_DISTRIBUCION_TERRITORIAL_CCAAField = value
        End Set
    End Property
    
    '''<remarks/>
    <System.Xml.Serialization.XmlElementAttribute("D_MOD24_DISTRIBUCION_TERRITORIAL_EEE")>  _
    Public Property D_MOD24_DISTRIBUCION_TERRITORIAL_EEE() As DEC_ANUAL_DE_CORREDORESD_MOD24_DISTRIBUCION_TERRITORIAL_EEE()
        Get
            Return Me.d_MOD24_DISTRIBUCION_TERRITORIAL_EEEField
        End Get
        Set
            Me.d_MOD24_DISTRIBUCION_TERRITORIAL_EEEField = value
        End Set
    End Property
    
    '''<remarks/>
    <System.Xml.Serialization.XmlElementAttribute("D_MOD24_DISTRIBUCION_TERRITORIAL_3P")>  _
    Public Property D_MOD24_DISTRIBUCION_TERRITORIAL_3P() As DEC_ANUAL_DE_CORREDORESD_MOD24_DISTRIBUCION_TERRITORIAL_3P()
        Get
            Return Me.d_MOD24_DISTRIBUCION_TERRITORIAL_3PField
        End Get
        Set
            Me.d_MOD24_DISTRIBUCION_TERRITORIAL_3PField = value
        End Set
    End Property
    
    '''<remarks/>
    <System.Xml.Serialization.XmlElementAttribute("D_MOD25_DISTRIBUCION_TERRITORIAL_CCAA")>  _
    Public Property D_MOD25_DISTRIBUCION_TERRITORIAL_CCAA() As DEC_ANUAL_DE_CORREDORESD_MOD25_DISTRIBUCION_TERRITORIAL_CCAA()
        Get
            ' The MOD25 territorial properties follow the three MOD24 ones, so all MOD24
            ' territorial elements are written before any MOD25 territorial element.
            Return Me.d_MOD25_DISTRIBUCION_TERRITORIAL_CCAAField
        End Get
        Set
            Me.d_MOD25_DISTRIBUCION_TERRITORIAL_CCAAField = value
        End Set
    End Property
    
    '''<remarks/>
    <System.Xml.Serialization.XmlElementAttribute("D_MOD25_DISTRIBUCION_TERRITORIAL_EEE")>  _
    Public Property D_MOD25_DISTRIBUCION_TERRITORIAL_EEE() As DEC_ANUAL_DE_CORREDORESD_MOD25_DISTRIBUCION_TERRITORIAL_EEE()
        Get
            Return Me.d_MOD25_DISTRIBUCION_TERRITORIAL_EEEField
        End Get
        Set
            Me.d_MOD25_DISTRIBUCION_TERRITORIAL_EEEField = value
        End Set
    End Property
    
    '''<remarks/>
    <System.Xml.Serialization.XmlElementAttribute("D_MOD25_DISTRIBUCION_TERRITORIAL_3P")>  _
    Public Property D_MOD25_DISTRIBUCION_TERRITORIAL_3P() As DEC_ANUAL_DE_CORREDORESD_MOD25_DISTRIBUCION_TERRITORIAL_3P()
        Get
            Return Me.d_MOD25_DISTRIBUCION_TERRITORIAL_3PField
        End Get
        Set
            Me.d_MOD25_DISTRIBUCION_TERRITORIAL_3PField = value
        End Set
    End Property
    
    '''<remarks/>
    <System.Xml.Serialization.XmlElementAttribute("D_MOD26_FONDOS_PLANES_PENSIONES")>  _
    Public Property D_MOD26_FONDOS_PLANES_PENSIONES() As DEC_ANUAL_DE_CORREDORESD_MOD26_FONDOS_PLANES_PENSIONES()
        Get
            ' This is the final repeated group. Every property after it is a single object, so
            ' this run of elements closes the repeated part of the document.
            Return Me.d_MOD26_FONDOS_PLANES_PENSIONESField
        End Get
        Set
            Me.d_MOD26_FONDOS_PLANES_PENSIONESField = value
        End Set
    End Property
    
    '''<remarks/>
    Public Property D_MOD31_32_INVERSION() As DEC_ANUAL_DE_CORREDORESD_MOD31_32_INVERSION
        Get
            ' The first of five single-object parts at the end of the document. Each is written at
            ' most once, in the order its property appears.
            Return Me.d_MOD31_32_INVERSIONField
        End Get
        Set
            Me.d_MOD31_32_INVERSIONField = value
        End Set
    End Property
    
    '''<remarks/>
    Public Property D_MOD31_INGRESOS_GASTOS() As DEC_ANUAL_DE_CORREDORESD_MOD31_INGRESOS_GASTOS
        Get
            Return Me.d_MOD31_INGRESOS_GASTOSField
        End Get
        Set
            ' The INGRESOS_GASTOS object and the CUENTA_PERDIDASYGANANCIAS object below are stored
            ' separately. Changing figures in one does not update the other.
            Me.d_MOD31_INGRESOS_GASTOSField = value
        End Set
    End Property
    
    '''<remarks/>
    Public Property D_MOD32_CUENTA_PERDIDASYGANANCIAS() As DEC_ANUAL_DE_CORREDORESD_MOD32_CUENTA_PERDIDASYGANANCIAS
        Get
            Return Me.d_MOD32_CUENTA_PERDIDASYGANANCIASField
        End Get
        Set
            Me.d_MOD32_CUENTA_PERDIDASYGANANCIASField = value
        End Set
    End Property
    
    '''<remarks/>
    Public Property D_MOD33_ACTIVO() As DEC_ANUAL_DE_CORREDORESD_MOD33_ACTIVO
        Get
            ' The ACTIVO and PASIVO parts are stored as two separate objects. This class performs
            ' no cross-check between them, so any totals that must agree have to be kept
            ' consistent by the code that fills them.
            Return Me.d_MOD33_ACTIVOField
        End Get
        Set
            Me.d_MOD33_ACTIVOField = value
        End Set
    End Property
    
    '''<remarks/>
    Public Property D_MOD33_PASIVO() As DEC_ANUAL_DE_CORREDORESD_MOD33_PASIVO
        Get
            Return Me.d_MOD33_PASIVOField
        End Get
        Set
            ' This last property produces the final child element under the root when it is set.
            ' When it is Nothing, the D_MOD33_ACTIVO element, if present, becomes the last child.
            Me.d_MOD33_PASIVOField = value
        End Set
    End Property
End Class
