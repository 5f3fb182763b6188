' Builds the annual declaration as a DEC_ANUAL_DE_CORREDORES object graph from the database and
' saves it as an XML file the user chooses. EstableceDCPrincipal sets the year and offers one
' action. The action handler shows a splash screen, creates the helper for the typed year, loads
' the agent and calls CrearXMLModeloDeclaracion, which fills the sections in a fixed order through
' the rellenarDatos builders. Once every section is set, RecorrerAtributosEsquema turns on the
' serializer's Specified flags, and only then is the graph written in ISO-8859-1 and opened.
' ObtieneBD must run first, because permissions and generation both read the context it stores in
' bd.
Imports DevExpress.Xpf.Bars
Imports tsWPF
Imports System.Linq.Expressions
Imports DevExpress.XtraSpreadsheet.Utils.Licensing
Imports System.IO
Imports System.Xml.Serialization
Imports DevExpress.Spreadsheet
Imports GestionSeltefen.Modelo2Declaracion

Public Class ucEstadisticasDGSXML
    Inherits tsWPF.tsUserControl

    ''' <summary>
    ''' Database context created by ObtieneBD; permissions, the helper and every section builder
    ''' read from this one instance.
    ''' </summary>
    Dim bd As bdGestionSeltefen.gestionseltefenEntities
    ''' <summary>
    ''' Rebuilt on each generation with the year typed at that moment, so later runs for another
    ''' year get fresh lookups.
    ''' </summary>
    Dim funcionesXML As UtilidadesXMLCorredores
    ''' <summary>
    ''' Declared without a type, so it is an Object field; it is passed unchanged to every section
    ''' builder.
    ''' </summary>
    Dim codigoXML = "J0805"

    Public Overrides ReadOnly Property idRegistroAplicacionActual As String
        Get
            Return "EstadisticasDGSXML"
        End Get
    End Property

    Public Overrides ReadOnly Property DescripcionRegistro As String
        Get
            Return "Estadisticas DGS XML"
        End Get
    End Property

    Public Overrides ReadOnly Property NombreTablaBase As String
        Get
            Return ""
        End Get
    End Property

    Public Overrides Sub EstableceDataContextSecundarios(Optional Background As Boolean = False)

    End Sub

    Public Overrides Sub EstableceTitulo()
        docpanel.Caption = "Generar Estadísticas XML para la D.G.S."
    End Sub

    Public Overrides Sub Cargado()
    End Sub

    Public Overrides Function EstableceDCPrincipal(Optional Background As Boolean = False, Optional FuerzaNuevo As Boolean = False, Optional Refrescar As Boolean = False) As EstadosAplicacion
        ' Seeds the current year; the user may overwrite it, and the text is later read by CInt,
        ' so a non-numeric entry fails during generation and is handled by the action's Catch.
        teAño.EditValue = Date.Now.Year
        ' Only one action is offered, and its idAccion 1 must match the Case in
        ' ucEstadisticasDGSXML_EjecutarAccion, or choosing it does nothing.
        Dim listAcciones As New List(Of Accion),
            la As New Accion With {.idAccion = 1,
          .Descripcion = "GENERAR XML"}
        listAcciones.Add(la)
        ContenedorAplicacion.cbAcciones.ItemsSource = listAcciones
        ' Preselects that single action so it can be run without choosing from the combo first.
        ContenedorAplicacion.beAcciones.EditValue = listAcciones.First.idAccion
        Return EstadosAplicacion.Buscar
    End Function

    Public Overrides Function ObtieneBD() As Object
        ' Keeps the context in the field as well as returning it, since the rest of the class uses
        ' bd rather than the returned value.
        bd = bdGestionSeltefen.gestionseltefenEntities.NuevoContexto(False, False, True, Nothing, True, Nothing)
        Return bd
    End Function
    Public Overrides Function ObtienePermisos() As Permisos

        ' Reads the bd field, so it gives a valid result only after ObtieneBD has set it.
        Dim permisosCalculados = bdGestionSeltefen.Utilidades.ObtienePermisos(bd,
                                                                             "AP.SEG-GENERALES",
                                                                             bdGestionSeltefen.Utilidades.dsc.idUsuario)
        ' Whatever the stored permissions allow, deleting and creating records are turned off,
        ' because this screen only produces a file.
        permisosCalculados.Eliminar = False
        permisosCalculados.Nuevos = False
        Return permisosCalculados

    End Function
    Private Sub ucEstadisticasDGSXML_EjecutarAccion(sender As Object, e As ItemClickEventArgs, idAccion As Integer) Handles Me.EjecutarAccion
        Select Case idAccion
            Case 1 'GENERAR XML 
                Try
                    ' Shows the splash only when none is already open, which avoids opening a
                    ' second one.
                    If Not DevExpress.Xpf.Core.DXSplashScreen.IsActive Then DevExpress.Xpf.Core.DXSplashScreen.Show(Of tsWPF.SplashScreenJalberen)()
                    DevExpress.Xpf.Core.DXSplashScreen.SetState("Generando XML ...")
                    ' The helper gets the raw year text, while CrearXMLModeloDeclaracion parses
                    ' the same text with CInt, so both work from one value.
                    funcionesXML = New UtilidadesXMLCorredores(bd, teAño.Text)
                    ' First throws when no agent has Codigo "2", and the Catch below reports that;
                    ' the Include loads the agent's direcciones along with it.
                    Dim datosAgente = bd.agentes.Include("direcciones").First(Function(x) x.Codigo = "2")

                    Dim DatosXML As DEC_ANUAL_DE_CORREDORES = CrearXMLModeloDeclaracion(datosAgente)

                    ' Closes the splash before the save dialog appears, so nothing covers the
                    ' dialog.
                    If DevExpress.Xpf.Core.DXSplashScreen.IsActive Then DevExpress.Xpf.Core.DXSplashScreen.Close()

                    Dim guardarFichero = New Microsoft.Win32.SaveFileDialog
                    guardarFichero.FileName = "DatosEstadisticasDGS.xml"
                    guardarFichero.Filter = "Archivo xml|*.xml"
                    guardarFichero.DefaultExt = ".xml"
                    guardarFichero.AddExtension = True

                    ' ShowDialog returns a nullable Boolean; Cancel or Nothing counts as False, so
                    ' no file is written and the built graph is dropped.
                    If guardarFichero.ShowDialog Then
                        Dim writer = New XmlSerializer(GetType(DEC_ANUAL_DE_CORREDORES))
                        Dim ns = New XmlSerializerNamespaces()
                        ' An empty prefix and namespace stop XmlSerializer from writing its
                        ' default xsi and xsd namespace declarations on the root element.
                        ns.Add("", "")
                        ' False overwrites any existing file; the writer's ISO-8859-1 encoding is
                        ' also the encoding named in the XML declaration.
                        Using xmlrdr = New StreamWriter(guardarFichero.FileName, False, System.Text.Encoding.GetEncoding("iso-8859-1"))
                            writer.Serialize(xmlrdr, DatosXML, ns)
                        End Using
                        ' Opens the saved file with whatever program the system associates with
                        ' .xml.
                        System.Diagnostics.Process.Start(guardarFichero.FileName)
                    End If

                Catch ex As Exception
                    ' The failure may happen while the splash is still open, so it is closed here
                    ' before the message box appears.
                    If DevExpress.Xpf.Core.DXSplashScreen.IsActive Then DevExpress.Xpf.Core.DXSplashScreen.Close()
                    FuncionesDinamicas.ErrorNoControladoAp(Me, ex)
                    DevExpress.Xpf.Core.DXMessageBox.Show(ex.Message, "Atención")
                End Try
        End Select
    End Sub
    ''' <summary>
    ''' Returns a new array one element longer, with item at the end; the caller must assign the
    ''' result back. Example: Nothing plus a gives {a}, then {a} plus b gives {a, b}. A Nothing item
    ''' is still added as an element.
    ''' </summary>
    Private Function agregarListadoXML(Of T)(ByVal array As T(), ByVal item As T) As T()
        If array Is Nothing Then
            Return New T() {item}
        Else
            Dim lista As List(Of T) = array.ToList()
            lista.Add(item)
            Return lista.ToArray()
        End If
    End Function

    ''' <summary>
    ''' Goes only one level deep: each top-level property, or each element of a top-level array.
    ''' A top-level array left as Nothing is skipped. Every other top-level property must hold a value
    ''' when this runs, because a Nothing object makes GetType throw.
    ''' </summary>
    Private Sub RecorrerAtributosEsquema(objEsquema As Object)
        Dim type As Type = objEsquema.GetType()

        ' Recorrer las propiedades del objeto
        For Each prop As Reflection.PropertyInfo In type.GetProperties()
            ' Verificar si el tipo de la propiedad es un array
            If prop.PropertyType.IsArray Then
                ' GetValue is read again on the next line; skipping Nothing here keeps the For
                ' Each from enumerating a Nothing array.
                If prop.GetValue(objEsquema) Is Nothing Then Continue For
                ' Recorrer los elementos del array
                For Each elem As Object In CType(prop.GetValue(objEsquema), Array)
                    ' Recorrer las propiedades del elemento del array
                    ActivarSpecified(elem)
                Next
            Else
                ' Recorrer las propiedades del elemento que no es un array
                ActivarSpecified(prop.GetValue(objEsquema))
            End If

        Next
    End Sub

    ' Procedimiento para recorrer las propiedades de un objeto y buscar las que terminan en "Specified"
    Private Sub ActivarSpecified(obj As Object)
        ' Throws if obj is Nothing, which is why the caller skips arrays that are Nothing.
        Dim type As Type = obj.GetType()

        ' Recorrer las propiedades del objeto
        For Each prop As Reflection.PropertyInfo In type.GetProperties()
            ' Verificar si el nombre de la propiedad termina en "Specified"
            If prop.Name.EndsWith("Specified") Then
                ' Obtener el nombre de la propiedad sin "Specified"
                Dim nombrePropiedad As String = prop.Name.Substring(0, prop.Name.Length - 9)

                ' Obtener la propiedad correspondiente al nombre sin "Specified"
                Dim propRelacionada As Reflection.PropertyInfo = type.GetProperty(nombrePropiedad)

                ' Verificar si se encontró la propiedad relacionada
                If propRelacionada IsNot Nothing Then
                    ' Obtener el valor de la propiedad relacionada
                    Dim valor As Object = propRelacionada.GetValue(obj)

                    ' Verificar si el valor no está en blanco
                    If valor IsNot Nothing AndAlso valor.ToString() <> "" AndAlso valor.ToString <> "01/01/0001 0:00:00" Then
                        ' Si el valor no está en blanco, establecer la propiedad "Specified" como True
                        prop.SetValue(obj, True)
                    End If
                End If
            End If
        Next
    End Sub
    Private Function CrearXMLModeloDeclaracion(datosAgente As bdGestionSeltefen.agentes) As DEC_ANUAL_DE_CORREDORES
        ' The year typed on screen, on 10 October. For 2024 it yields "2024-10-10T00:00:00", using
        ' the culture's time separator for ":".
        Dim periodoDeclarado = New DateTime(CInt(teAño.Text), 10, 10).ToString("yyyy-MM-dd\T00:00:00")
        ' Array sections start as Nothing; agregarListadoXML creates them on their first append.
        Dim datosXML1 = New DEC_ANUAL_DE_CORREDORES

        ' Assigned directly instead of appended, so this builder returns the full value of the
        ' property; the same applies to every other section set with a plain assignment below.
        datosXML1.D_MOD00_DATOS_COMPLEMENTARIOS = Complementarios.rellenarDatos(bd, periodoDeclarado, codigoXML)

        datosXML1.D_MOD01_02_DECLARACION = agregarListadoXML(datosXML1.D_MOD01_02_DECLARACION, Modelo2Declaracion.rellenarDatos(bd, datosAgente, periodoDeclarado, codigoXML))

        datosXML1.D_MOD01_02_IBAN = agregarListadoXML(datosXML1.D_MOD01_02_IBAN, Mod02IBAN.rellenarDatos(bd, periodoDeclarado, codigoXML))

        datosXML1.D_MOD02_SOCIO = agregarListadoXML(datosXML1.D_MOD02_SOCIO, Mod02Socios.rellenarDatos(bd, periodoDeclarado, codigoXML))

        ' Every enumeration row whose Codigo contains ORGADMIN, in Orden order, gets one
        ' ADMIN_DIRECCION entry built with the last argument False.
        Dim ListadoOrganoAdministracion = (From x In bd.enumeraciones
                                           Where x.Codigo.Contains("ORGADMIN")
                                           Order By x.Orden).ToList

        For Each socio In ListadoOrganoAdministracion
            datosXML1.D_MOD02_ADMIN_DIRECCION = agregarListadoXML(datosXML1.D_MOD02_ADMIN_DIRECCION, AdminDireccion.rellenarDatos(bd, periodoDeclarado, codigoXML, socio, False))
        Next
        ' FirstOrDefault yields Nothing when no row carries this ValorAlfabetico1, and that
        ' Nothing is passed to the builder below.
        Dim socioDireccion = ListadoOrganoAdministracion.FirstOrDefault(Function(x) x.ValorAlfabetico1 = "12345678Z")
        ' Appends one more entry after the loop, built with True, so the row that matches appears
        ' twice, once from the loop and once here.
        datosXML1.D_MOD02_ADMIN_DIRECCION = agregarListadoXML(datosXML1.D_MOD02_ADMIN_DIRECCION, AdminDireccion.rellenarDatos(bd, periodoDeclarado, codigoXML, socioDireccion, True))

        Dim ListadoMediosPersonales = (From x In bd.enumeraciones
                                       Where x.Codigo.Contains("DECCORREDORES.MODELO1.1_MEDIOSPER")).ToList
        For Each tipoMedioPersonal In ListadoMediosPersonales
            datosXML1.D_MOD1_MEDIOS_PERSONALES = agregarListadoXML(datosXML1.D_MOD1_MEDIOS_PERSONALES, MediosPersonales.rellenarDatos(tipoMedioPersonal, periodoDeclarado, codigoXML))
        Next

        Dim ListadoMediosAfectados = (From x In bd.enumeraciones
                                      Where x.Codigo.Contains("DECCORREDORES.MODELO1.1_MPAFECTADOS")).ToList
        For Each tipoMedioPersonalAfectado In ListadoMediosAfectados
            datosXML1.D_MOD1_MEDIOS_PERSONALES_AFECTOS = agregarListadoXML(datosXML1.D_MOD1_MEDIOS_PERSONALES_AFECTOS, MediosPersonalesAfectados.rellenarDatos(tipoMedioPersonalAfectado, periodoDeclarado, codigoXML))
        Next

        datosXML1.D_MOD1_SEDE_PROFESIONAL = agregarListadoXML(datosXML1.D_MOD1_SEDE_PROFESIONAL, SedeProfesional.rellenarDatos(bd, periodoDeclarado, codigoXML))

        datosXML1.D_MOD1_SUCURSAL = agregarListadoXML(datosXML1.D_MOD1_SUCURSAL, Sucursal.rellenarDatos(bd, periodoDeclarado, codigoXML))


        Dim tiposPuesto = New List(Of Integer) From {1, 8, 2, 7}
        ' AsEnumerable loads all agents and filters them in memory, so Char.IsLetter and CIF(0)
        ' run as .NET code rather than in the query. Only active agents whose CIF starts with a
        ' letter are kept, ordered by Nombre.
        Dim personalInterno = (From x In bd.agentes.AsEnumerable
                               Where x.FechaBaja Is Nothing AndAlso Char.IsLetter(x.CIF(0))
                               Order By x.Nombre).ToList
        For Each persona In personalInterno
            ' Every person gets one entry per puesto type, in the order 1, 8, 2, 7. Example: two
            ' people give eight entries, the first four for the first person.
            For Each tipoPuesto In tiposPuesto
                datosXML1.D_MOD1_MEDIOS_PERSONALES_EXTERNOS = agregarListadoXML(datosXML1.D_MOD1_MEDIOS_PERSONALES_EXTERNOS, MediosPersonalesExternos.rellenarDatos(bd, periodoDeclarado, codigoXML, persona, tipoPuesto))
            Next
        Next

        Dim ListadoHorasTrabajadas = (From x In bd.enumeraciones
                                      Where x.Codigo.Contains("DECCORREDORES.MODELO1.1_HORASTRTA")).ToList
        For Each tipoHorasTrabajadas In ListadoHorasTrabajadas
            datosXML1.D_MOD1_HORAS_TRABAJADAS_EJERCICIO = agregarListadoXML(datosXML1.D_MOD1_HORAS_TRABAJADAS_EJERCICIO, HorasTrabajadasEjercicio.rellenarDatos(tipoHorasTrabajadas, periodoDeclarado, codigoXML))
        Next

        datosXML1.D_MOD12_ACTIVIDAD_EXTERNALIZADA = agregarListadoXML(datosXML1.D_MOD12_ACTIVIDAD_EXTERNALIZADA, ActividadExternalizada.rellenarDatos(bd, periodoDeclarado, codigoXML))

        datosXML1.D_MOD12_DATOS_RECLAMACIONES = Reclamaciones.rellenarDatos(bd, periodoDeclarado, codigoXML)

        datosXML1.D_MOD12_NUM_RECLAMACIONES = agregarListadoXML(datosXML1.D_MOD12_NUM_RECLAMACIONES, NumReclamaciones.rellenarDatos(bd, periodoDeclarado, codigoXML))

        datosXML1.D_MOD12_DIAS_RESOL_RECLAMACIONES = DiasResolReclamaciones.rellenarDatos(bd, periodoDeclarado, codigoXML)

        Dim ListadoCompañiasVirtud = funcionesXML.listadoCompanias("VT").ToList
        Dim ListadoCompañiasNP = funcionesXML.listadoCompanias("NP").ToList

        ' The same section receives two entries, VT companies with 1 and then NP companies with 2.
        datosXML1.D_MOD211_DISTRIBUCION_CARTERA = agregarListadoXML(datosXML1.D_MOD211_DISTRIBUCION_CARTERA, DistribucionCartera.rellenarDatos(bd, periodoDeclarado, codigoXML, ListadoCompañiasVirtud, 1))
        datosXML1.D_MOD211_DISTRIBUCION_CARTERA = agregarListadoXML(datosXML1.D_MOD211_DISTRIBUCION_CARTERA, DistribucionCartera.rellenarDatos(bd, periodoDeclarado, codigoXML, ListadoCompañiasNP, 2))

        ' Iterates VT company names only. First on the NP list throws if a VT company has no NP
        ' row, and a name repeated in VT yields repeated entries built from the same first rows.
        For Each nombreCompañia In ListadoCompañiasVirtud.Select(Function(x) x.Compañia).ToList
            Dim filaVT = ListadoCompañiasVirtud.First(Function(x) x.Compañia = nombreCompañia)
            Dim filaNP = ListadoCompañiasNP.First(Function(x) x.Compañia = nombreCompañia)

            datosXML1.D_MOD211_VOL_TOTAL_X_ENTIDAD_ASEGURADORA = agregarListadoXML(datosXML1.D_MOD211_VOL_TOTAL_X_ENTIDAD_ASEGURADORA, VolTotalXEntidadAseguradora.rellenarDatos(bd, periodoDeclarado, codigoXML, nombreCompañia, filaVT, filaNP))
        Next

        Dim listadoTipoPoliza = (From x In bd.enumeraciones
                                 Where x.Codigo.Contains("DECCORREDORES.MODELO2.1_POLIZASCOLEC")).ToList
        For Each polizaColectiva In listadoTipoPoliza
            datosXML1.D_MOD211_POLIZAS_COLECTIVAS = agregarListadoXML(datosXML1.D_MOD211_POLIZAS_COLECTIVAS, PolizasColectivas.rellenarDatos(polizaColectiva, periodoDeclarado, codigoXML))
        Next
        datosXML1.D_MOD212_DISTRIBUCION_REASEGURO = agregarListadoXML(datosXML1.D_MOD212_DISTRIBUCION_REASEGURO, DistribucionReaseguro.rellenarDatos(bd, periodoDeclarado, codigoXML))

        datosXML1.D_MOD212_VOL_TOTAL_X_ENTIDAD_REASEGURADORA = agregarListadoXML(datosXML1.D_MOD212_VOL_TOTAL_X_ENTIDAD_REASEGURADORA, VolTotalXEntidadReaseguradora.rellenarDatos(bd, periodoDeclarado, codigoXML))

        ' One DISTRIBUCION_CARTERA_RAMOS entry is appended per ramo returned by the helper, in the
        ' order returned.
        Dim ListadoRamosNoVida = funcionesXML.devolverListadoRamos()
        For Each ramo In ListadoRamosNoVida
            datosXML1.D_MOD22_23_DISTRIBUCION_CARTERA_RAMOS = agregarListadoXML(datosXML1.D_MOD22_23_DISTRIBUCION_CARTERA_RAMOS, DistribucionCarteraRamos.rellenarDatos(bd, periodoDeclarado, codigoXML, ramo))
        Next

        Dim listadoComunidades = funcionesXML.devolverListadoComunidades
        For Each comunidad In listadoComunidades
            datosXML1.D_MOD24_DISTRIBUCION_TERRITORIAL_CCAA = agregarListadoXML(datosXML1.D_MOD24_DISTRIBUCION_TERRITORIAL_CCAA, DistribucionTerritorialCCAA2024.rellenarDatos(bd, periodoDeclarado, codigoXML, comunidad))
        Next

        datosXML1.D_MOD24_DISTRIBUCION_TERRITORIAL_EEE = agregarListadoXML(datosXML1.D_MOD24_DISTRIBUCION_TERRITORIAL_EEE, DistribucionTerritorialEEE2024.rellenarDatos(bd, periodoDeclarado, codigoXML))
        datosXML1.D_MOD24_DISTRIBUCION_TERRITORIAL_3P = agregarListadoXML(datosXML1.D_MOD24_DISTRIBUCION_TERRITORIAL_3P, DistribucionTerritorial3P2024.rellenarDatos(bd, periodoDeclarado, codigoXML))

        datosXML1.D_MOD25_DISTRIBUCION_TERRITORIAL_CCAA = agregarListadoXML(datosXML1.D_MOD25_DISTRIBUCION_TERRITORIAL_CCAA, DistribucionTerritorialCCAA2025.rellenarDatos(bd, periodoDeclarado, codigoXML))
        datosXML1.D_MOD25_DISTRIBUCION_TERRITORIAL_EEE = agregarListadoXML(datosXML1.D_MOD25_DISTRIBUCION_TERRITORIAL_EEE, DistribucionTerritorialEEE2025.rellenarDatos(bd, periodoDeclarado, codigoXML))
        datosXML1.D_MOD25_DISTRIBUCION_TERRITORIAL_3P = agregarListadoXML(datosXML1.D_MOD25_DISTRIBUCION_TERRITORIAL_3P, DistribucionTerritorial3P2025.rellenarDatos(bd, periodoDeclarado, codigoXML))

        datosXML1.D_MOD26_FONDOS_PLANES_PENSIONES = agregarListadoXML(datosXML1.D_MOD26_FONDOS_PLANES_PENSIONES, FondoPlanesPensiones.rellenarDatos(bd, periodoDeclarado, codigoXML))
        datosXML1.D_MOD31_32_INVERSION = Inversion.rellenarDatos(bd, periodoDeclarado, codigoXML, funcionesXML)
        datosXML1.D_MOD31_INGRESOS_GASTOS = IngresosGastos.rellenarDatos(bd, periodoDeclarado, codigoXML)
        datosXML1.D_MOD32_CUENTA_PERDIDASYGANANCIAS = CuentaPerdidasGanancias.rellenarDatos(bd, periodoDeclarado, codigoXML, funcionesXML)

        datosXML1.D_MOD33_ACTIVO = Activo.rellenarDatos(bd, periodoDeclarado, codigoXML)
        datosXML1.D_MOD33_PASIVO = Pasivo.rellenarDatos(bd, periodoDeclarado, codigoXML)

        'Rellenamos todos los "specified" de las propiedades del esquema 

        RecorrerAtributosEsquema(datosXML1)

        Return datosXML1
    End Function
End Class
