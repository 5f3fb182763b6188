Imports System.Globalization
Imports System.IO
Imports System.Xml.Serialization
Imports bdGestionSeltefen
Imports GestionSeltefen

' The DGS annual broker return (XML J0805), through the program's own classes: UtilidadesXMLCorredores and the
' Shared rellenarDatos builders. Each test declares a year of its own, so only its rows fall in it.
<Collection("BD")>
Public Class DeclaracionDGSTests
    ''' <summary>
    ''' The counter is Shared and rises once for each test instance, and xUnit builds a fresh
    ''' instance for every test, so each test gets its own year: the first gets 2201, the next 2202,
    ''' and so on. Interlocked keeps two instances built on parallel threads from taking the same
    ''' year.
    ''' </summary>
    Private Shared ultimoAño As Integer = 2200 ' years of their own: rows of another year go 100 years back
    ''' <summary>
    ''' Eight hex characters from a new GUID go into codes, names and tax IDs, so rows created by
    ''' one test run never collide with rows left in the shared database by earlier runs. Provincia
    ''' and Compania cut the suffix to five and four characters.
    ''' </summary>
    Private ReadOnly sufijo As String = Guid.NewGuid().ToString("N").Substring(0, 8)
    ''' <summary>
    ''' Interlocked.Increment returns the value after the increment, so no test ever uses 2200
    ''' itself.
    ''' </summary>
    Private ReadOnly año As Integer = Threading.Interlocked.Increment(ultimoAño)
    ''' <summary>
    ''' Clave is passed to every rellenarDatos builder, and the first test reads it back from
    ''' D_MOD00_DATOS_COMPLEMENTARIOS.CLAVE.
    ''' </summary>
    Private Const Clave = "J0805"
    Private numero As Integer

    ''' <summary>
    ''' Counts 1, 2, 3… within one test instance, so policies made by the same test get distinct
    ''' numbers such as "P" &amp; sufijo &amp; "1" and "P" &amp; sufijo &amp; "2".
    ''' </summary>
    Private Function NuevoNumero() As Integer
        numero += 1
        Return numero
    End Function

    ''' <summary>
    ''' The body is empty. The BaseDatosPrueba parameter makes xUnit create the "BD" collection
    ''' fixture and share it before any test runs; each test then opens its own contexts through
    ''' NuevoContexto.
    ''' </summary>
    Public Sub New(bd As BaseDatosPrueba)
    End Sub

#Region "Datos"
    ''' <summary>
    ''' First throws when no enumeration has the code, so codes such as "TCO.A", "TRC.E", "TRC.C"
    ''' and "TIPP.CIA" must already exist in the seed data.
    ''' </summary>
    Private Shared Function Id(bd As gestionseltefenEntities, codigo As String) As Integer
        Return bd.enumeraciones.First(Function(e) e.Codigo = codigo).idEnumeracion
    End Function

    ''' <summary>
    ''' Creates an enumeration in the "PRUEBADGS" group, creating the group on first use. The new
    ''' enumeration is only added to the context, so it gets its id at the caller's next
    ''' SaveChanges.
    ''' </summary>
    Private Function Enumeracion(bd As gestionseltefenEntities, codigo As String, descripcion As String) As enumeraciones
        Dim g = bd.gruposenumeraciones.FirstOrDefault(Function(x) x.Grupo = "PRUEBADGS")
        If g Is Nothing Then g = New gruposenumeraciones With {.Grupo = "PRUEBADGS", .Descripcion = "Pruebas"} : bd.gruposenumeraciones.AddObject(g)
        Dim e As New enumeraciones With {.Codigo = codigo, .Descripcion = descripcion, .gruposenumeraciones = g}
        bd.enumeraciones.AddObject(e)
        Return e
    End Function

    ' The agents the return looks up by code: "1" (Sevilla) and "2" (Antequera, the declarant) form the own network;
    ' the seed holds them, and their tax ID and address are entered as the owner would.
    Private Shared Function AgentePropio(bd As gestionseltefenEntities, codigo As String) As agentes
        ' First throws if the seed lacks the agent, and Declaracion needs agent "2" to exist.
        Dim a = bd.agentes.First(Function(x) x.Codigo = codigo)
        ' The CIF check makes this idempotent: only the first test to run fills in and saves the
        ' tax ID and address, and later tests get the agent unchanged. For code "1" the values are
        ' "B12345671" and postal code "11001".
        If a.CIF Is Nothing Then
            a.CIF = "B1234567" & codigo : a.direcciones = New direcciones With {.Direccion = "Plaza " & codigo, .CodigoPostal = codigo & "1001"}
            bd.SaveChanges()
        End If
        Return a
    End Function

    ''' <summary>
    ''' Makes an external collaborator. Its CIF starts with a letter, so Declaracion lists it among
    ''' the agents of D_MOD1_MEDIOS_PERSONALES_EXTERNOS. Without a province it has no address at
    ''' all. The agent is saved by the next SaveChanges, usually the one in Recibo.
    ''' </summary>
    Private Function Agente(bd As gestionseltefenEntities, Optional provincia As String = Nothing) As agentes
        Dim a As New agentes With {.Codigo = "X" & sufijo, .Nombre = "Colaborador " & sufijo, .CIF = "B" & sufijo}
        ' The postal code is the province code followed by "001", for example "Dabcde001" for a
        ' province made by Provincia.
        If provincia IsNot Nothing Then a.direcciones = New direcciones With {.Direccion = "Calle 1", .CodigoPostal = provincia & "001", .CodigoProvincia = provincia}
        bd.agentes.AddObject(a)
        Return a
    End Function

    ' A province of a region of its own; the region's enumeration holds its DGS code in ValorNumerico1. The return needs
    ' every province in a region with a code (one without makes devolverListadoComunidades throw): provinces other tests
    ' left without one are put in a region "Otras".
    Private Function Provincia(bd As gestionseltefenEntities, codigoDGS As Integer) As String
        ' The region's DGS code is stored in ValorNumerico1. The fourth test passes 7 and reads it
        ' back as NCODCCAA "07".
        Dim ccaa = Enumeracion(bd, "CCAA." & sufijo, "Comunidad " & sufijo)
        ccaa.ValorNumerico1 = codigoDGS
        ' Saved here so the region enumeration has its generated idEnumeracion before that id is
        ' copied into the plain idCCAA columns below.
        bd.SaveChanges()
        ' The query picks provinces with no region name, or whose idCCAA matches no enumeration.
        ' ToList materialises them before they are changed inside the loop.
        For Each p In bd.provincias.Where(Function(x) x.ComunidadAutonoma Is Nothing OrElse Not bd.enumeraciones.Any(Function(e) e.idEnumeracion = x.idCCAA)).ToList
            ' These provinces point at this test's region enumeration, so they take its DGS code,
            ' but they keep the name "Otras".
            p.ComunidadAutonoma = "Otras" : p.idCCAA = ccaa.idEnumeracion
        Next
        ' The code is "D" followed by five suffix characters, six characters in all.
        Dim codigo = "D" & sufijo.Substring(0, 5)
        bd.provincias.AddObject(New provincias With {.CodigoProvincia = codigo, .Nombre = "Provincia " & sufijo, .ComunidadAutonoma = "Comunidad " & sufijo, .idCCAA = ccaa.idEnumeracion})
        ' Saved so the province exists before Agente's address refers to its code.
        bd.SaveChanges()
        Return codigo
    End Function

    ''' <summary>
    ''' CodigoDGS is "C" plus the given name, which the first test reads back as SCLAVEENT "CNorte".
    ''' The company is saved at once so idCompania is known to the tests that store it.
    ''' </summary>
    Private Function Compania(bd As gestionseltefenEntities, nombre As String) As companias
        Dim c As New companias With {.Codigo = nombre & sufijo.Substring(0, 4), .Nombre = "Compañía " & nombre & " " & sufijo, .CodigoDGS = "C" & nombre, .FechaAlta = Today}
        bd.companias.AddObject(c)
        bd.SaveChanges()
        Return c
    End Function

    ' A natural person has a DNI; a legal person a valid CIF (B12345674).
    Private Function Persona(bd As gestionseltefenEntities, juridica As Boolean) As entidades
        ' Every test reuses the same two fixed tax IDs. Only RazonSocial or Nombre, set on the
        ' next line, carries the test's suffix.
        Dim e As New entidades With {.CIF = If(juridica, "B12345674", "12345678Z"), .direcciones1 = New direcciones With {.Direccion = "Calle 2"}}
        If juridica Then e.RazonSocial = "Empresa " & sufijo Else e.Nombre = "Persona " & sufijo
        bd.entidades.AddObject(e)
        Return e
    End Function

    Private Function Ramo(bd As gestionseltefenEntities, familia As enumeraciones) As ramos
        ' The family is linked through enumeraciones1. The branch code is "R" & sufijo followed by
        ' the length of the family's code.
        Dim r As New ramos With {.Codigo = "R" & sufijo & familia.Codigo.Length, .Descripcion = "Ramo " & familia.Descripcion, .enumeraciones1 = familia}
        bd.ramos.AddObject(r)
        Return r
    End Function

    ' A DGS family of branches: Descripcion starting "VIDA" makes its branches life; ValorNumerico2 groups the branches.
    Private Function Familia(bd As gestionseltefenEntities, vida As Boolean) As enumeraciones
        ' The code is "FAMDGS.V" or "FAMDGS.N" plus the suffix. The description starts with "VIDA
        ' " only for a life family.
        Dim f = Enumeracion(bd, "FAMDGS." & If(vida, "V", "N") & sufijo, If(vida, "VIDA ", "Diversos ") & sufijo)
        ' ValorNumerico2 is unique per test year: year 2201 gives 22011 for life and 22012 for
        ' non-life, and the tests filter rows by these values. The third test reads the non-life
        ' values back as CodigoGrupoRamo 2, CodigoTramo 20 (from ValorAlfabetico4) and
        ' NumListTramo 3 (from ValorAlfabetico3).
        f.ValorNumerico2 = año * 10 + If(vida, 1, 2) : f.ValorNumerico3 = If(vida, 1, 2) : f.ValorAlfabetico3 = "3" : f.ValorAlfabetico4 = If(vida, "10", "20")
        Return f
    End Function

    ' A receipt billed in the year to its agent (what the return counts), on a policy of its own.
    Private Function Recibo(bd As gestionseltefenEntities, cia As companias, ramo As ramos, ag As agentes, tomador As entidades, tipo As String, prima As Double, comision As Double, comisionAgente As Double,
                            Optional facturado As Date? = Nothing) As recibos
        ' Each receipt gets its own policy, numbered through NuevoNumero, running from 1 January
        ' of the year to 1 January of the next.
        Dim p As New polizassg With {.NumeroPoliza = "P" & sufijo & NuevoNumero(), .agentes = ag, .companias = cia, .ramos = ramo,
            .FechaEfecto = New Date(año, 1, 1), .FechaVencimiento = New Date(año + 1, 1, 1), .FechaIncorporacionPropuesta = New Date(año, 1, 1), .FechaModificacion = Now, .idTipoCobro = Id(bd, "TCO.A")}
        bd.polizassg.AddObject(p)
        ' The policy holder decides which column a receipt's premium falls in. In the first test,
        ' the receipts of pf add up in the PF columns (100 + 50 = 150) and those of pj in the PJ
        ' columns.
        bd.entidadespolizas.AddObject(New entidadespolizas With {.polizassg = p, .entidades = tomador, .EsTomador = True})
        ' Every date falls inside the year. If(facturado, …) bills the receipt on 1 March unless a
        ' billing date is given. TotalRecibo is the premium times 1.1, so 100 gives 110. The tests
        ' show that "TRC.E" receipts also count as new business, while "TRC.C" receipts count only
        ' in the portfolio.
        Dim r As New recibos With {.CodigoRecibo = "R" & sufijo, .polizassg = p, .agentes = ag, .idTipo = Id(bd, tipo), .FechaEfecto = New Date(año, 2, 1), .FechaVencimiento = New Date(año + 1, 2, 1),
            .FechaInicio = New Date(año, 2, 1), .FechaImpresionTalon = New Date(año, 2, 1), .FechaModificacion = Now, .FechaFacturacion = If(facturado, New Date(año, 3, 1)),
            .PrimaNeta = prima, .TotalRecibo = prima * 1.1, .TotalComision = comision, .ComisionAgente = comisionAgente}
        bd.recibos.AddObject(r)
        ' Saving each receipt lets callers change the returned row afterwards and save it again,
        ' as the second test does.
        bd.SaveChanges()
        Return r
    End Function

    Private Function PolizaAgraria(bd As gestionseltefenEntities, cia As companias, ag As agentes, asegurado As entidades, prima As Double, comision As Double, comisionAgente As Double) As polizasagrario
        ' The agrarian policy is dated 1 April and booked in the year. It is linked to its company
        ' by id, which exists because Compania has already saved the company. The insured party,
        ' entidades1, decides whether it counts as PF or PJ.
        Dim pa As New polizasagrario With {.poliza = "AG" & sufijo, .agentes = ag, .idCia = cia.idCompania, .entidades1 = asegurado, .fechaPoliza = New Date(año, 4, 1), .anoContable = año,
            .primaComercialNeta = prima, .totalComisiones = comision, .comisionesComisionAgente = comisionAgente}
        bd.polizasagrario.AddObject(pa)
        bd.SaveChanges()
        Return pa
    End Function
#End Region

#Region "La pantalla"
    ' ucEstadisticasDGSXML (a WPF UserControl) builds the return in its Private CrearXMLModeloDeclaracion and flags the
    ' *Specified members in its Private RecorrerAtributosEsquema/ActivarSpecified, under the program's es-ES culture;
    ' neither can be reached, so this is the same sequence of the program's Public builders, step by step.
    Private Shared Function Declaracion(bd As gestionseltefenEntities, año As Integer) As DEC_ANUAL_DE_CORREDORES
        ' The thread's culture is saved here and restored in the Finally block, so later tests on
        ' the same thread are not left running under es-ES.
        Dim cultura = Threading.Thread.CurrentThread.CurrentCulture
        ' The "Specified" check below compares ToString output with the es-ES form of an unset
        ' Date. Under another culture that form differs, and unset dates would be flagged.
        Threading.Thread.CurrentThread.CurrentCulture = New CultureInfo("es-ES")
        Try
            ' The year given here limits every query that u runs for the builders that receive it,
            ' and for the company and branch lists.
            Dim u As New UtilidadesXMLCorredores(bd, año)
            ' The declarant is agent "2", loaded with its address. First throws without it, which
            ' is why every test calls AgentePropio(bd, "2").
            Dim agente = bd.agentes.Include("direcciones").First(Function(x) x.Codigo = "2")
            ' Gives 10 October of the year with a literal "T00:00:00" appended; for 2201 this is
            ' "2201-10-10T00:00:00". The first test reads this back as each region's TRIMESTRE.
            Dim t = New DateTime(año, 10, 10).ToString("yyyy-MM-dd\T00:00:00")
            Dim d As New DEC_ANUAL_DE_CORREDORES
            d.D_MOD00_DATOS_COMPLEMENTARIOS = Complementarios.rellenarDatos(bd, t, Clave)
            d.D_MOD01_02_DECLARACION = {Modelo2Declaracion.rellenarDatos(bd, agente, t, Clave)}
            d.D_MOD01_02_IBAN = {Mod02IBAN.rellenarDatos(bd, t, Clave)}
            d.D_MOD02_SOCIO = {Mod02Socios.rellenarDatos(bd, t, Clave)}
            ' ToList runs the query in the store, so the Select and FirstOrDefault that follow
            ' work on objects in memory.
            Dim organo = bd.enumeraciones.Where(Function(x) x.Codigo.Contains("ORGADMIN")).OrderBy(Function(x) x.Orden).ToList
            ' One row is written per governing-body member, plus one last row, with flag True,
            ' built from the member whose ValorAlfabetico1 is "12345678Z". When no member matches,
            ' that row is built from Nothing.
            d.D_MOD02_ADMIN_DIRECCION = organo.Select(Function(s) AdminDireccion.rellenarDatos(bd, t, Clave, s, False)).
                Concat({AdminDireccion.rellenarDatos(bd, t, Clave, organo.FirstOrDefault(Function(x) x.ValorAlfabetico1 = "12345678Z"), True)}).ToArray
            ' ToList comes before Select because the builders run in memory and cannot be
            ' translated into a store query. Lista turns an empty result into a missing section.
            d.D_MOD1_MEDIOS_PERSONALES = Lista(bd.enumeraciones.Where(Function(x) x.Codigo.Contains("DECCORREDORES.MODELO1.1_MEDIOSPER")).ToList.Select(Function(m) MediosPersonales.rellenarDatos(m, t, Clave)))
            d.D_MOD1_MEDIOS_PERSONALES_AFECTOS = Lista(bd.enumeraciones.Where(Function(x) x.Codigo.Contains("DECCORREDORES.MODELO1.1_MPAFECTADOS")).ToList.Select(Function(m) MediosPersonalesAfectados.rellenarDatos(m, t, Clave)))
            d.D_MOD1_SEDE_PROFESIONAL = {SedeProfesional.rellenarDatos(bd, t, Clave)}
            d.D_MOD1_SUCURSAL = {Sucursal.rellenarDatos(bd, t, Clave)}
            ' The screen reads x.CIF(0) of every active agent and throws on one without CIF (see the report): those are skipped here.
            Dim internos = bd.agentes.AsEnumerable.Where(Function(x) x.FechaBaja Is Nothing AndAlso Not String.IsNullOrEmpty(x.CIF) AndAlso Char.IsLetter(x.CIF(0))).OrderBy(Function(x) x.Nombre).ToList
            ' The cross join gives four rows per agent, with types 1, 8, 2 and 7 in that order,
            ' for each agent sorted by name.
            d.D_MOD1_MEDIOS_PERSONALES_EXTERNOS = Lista(From p In internos, tp In {1, 8, 2, 7} Select MediosPersonalesExternos.rellenarDatos(bd, t, Clave, p, tp))
            d.D_MOD1_HORAS_TRABAJADAS_EJERCICIO = Lista(bd.enumeraciones.Where(Function(x) x.Codigo.Contains("DECCORREDORES.MODELO1.1_HORASTRTA")).ToList.Select(Function(h) HorasTrabajadasEjercicio.rellenarDatos(h, t, Clave)))
            d.D_MOD12_ACTIVIDAD_EXTERNALIZADA = {ActividadExternalizada.rellenarDatos(bd, t, Clave)}
            d.D_MOD12_DATOS_RECLAMACIONES = Reclamaciones.rellenarDatos(bd, t, Clave)
            d.D_MOD12_NUM_RECLAMACIONES = {NumReclamaciones.rellenarDatos(bd, t, Clave)}
            d.D_MOD12_DIAS_RESOL_RECLAMACIONES = DiasResolReclamaciones.rellenarDatos(bd, t, Clave)
            ' "VT" and "NP" are the two company lists. The first test's values show VT holding the
            ' whole year's premiums and NP only the new business.
            Dim vt = u.listadoCompanias("VT"), np = u.listadoCompanias("NP")
            ' Distribution 1 is built from the VT list and distribution 2 from the NP list. The
            ' first test picks rows by NCODDISTRIBUCION.
            d.D_MOD211_DISTRIBUCION_CARTERA = {DistribucionCartera.rellenarDatos(bd, t, Clave, vt, 1), DistribucionCartera.rellenarDatos(bd, t, Clave, np, 2)}
            ' One row per VT company, paired by name with its VT and NP entries. First throws if a
            ' VT company is missing from the NP list.
            d.D_MOD211_VOL_TOTAL_X_ENTIDAD_ASEGURADORA = Lista(vt.Select(Function(c) VolTotalXEntidadAseguradora.rellenarDatos(bd, t, Clave, c.Compañia, vt.First(Function(x) x.Compañia = c.Compañia), np.First(Function(x) x.Compañia = c.Compañia))))
            d.D_MOD211_POLIZAS_COLECTIVAS = Lista(bd.enumeraciones.Where(Function(x) x.Codigo.Contains("DECCORREDORES.MODELO2.1_POLIZASCOLEC")).ToList.Select(Function(p) PolizasColectivas.rellenarDatos(p, t, Clave)))
            d.D_MOD212_DISTRIBUCION_REASEGURO = {DistribucionReaseguro.rellenarDatos(bd, t, Clave)}
            d.D_MOD212_VOL_TOTAL_X_ENTIDAD_REASEGURADORA = {VolTotalXEntidadReaseguradora.rellenarDatos(bd, t, Clave)}
            d.D_MOD22_23_DISTRIBUCION_CARTERA_RAMOS = Lista(u.devolverListadoRamos().Select(Function(r) DistribucionCarteraRamos.rellenarDatos(bd, t, Clave, r)))
            ' Regions come from devolverListadoComunidades, so a province left without a coded
            ' region stops the build here.
            d.D_MOD24_DISTRIBUCION_TERRITORIAL_CCAA = Lista(u.devolverListadoComunidades.Select(Function(c) DistribucionTerritorialCCAA2024.rellenarDatos(bd, t, Clave, c)))
            d.D_MOD24_DISTRIBUCION_TERRITORIAL_EEE = {DistribucionTerritorialEEE2024.rellenarDatos(bd, t, Clave)}
            d.D_MOD24_DISTRIBUCION_TERRITORIAL_3P = {DistribucionTerritorial3P2024.rellenarDatos(bd, t, Clave)}
            d.D_MOD25_DISTRIBUCION_TERRITORIAL_CCAA = {DistribucionTerritorialCCAA2025.rellenarDatos(bd, t, Clave)}
            d.D_MOD25_DISTRIBUCION_TERRITORIAL_EEE = {DistribucionTerritorialEEE2025.rellenarDatos(bd, t, Clave)}
            d.D_MOD25_DISTRIBUCION_TERRITORIAL_3P = {DistribucionTerritorial3P2025.rellenarDatos(bd, t, Clave)}
            d.D_MOD26_FONDOS_PLANES_PENSIONES = {FondoPlanesPensiones.rellenarDatos(bd, t, Clave)}
            d.D_MOD31_32_INVERSION = Inversion.rellenarDatos(bd, t, Clave, u)
            d.D_MOD31_INGRESOS_GASTOS = IngresosGastos.rellenarDatos(bd, t, Clave)
            d.D_MOD32_CUENTA_PERDIDASYGANANCIAS = CuentaPerdidasGanancias.rellenarDatos(bd, t, Clave, u)
            d.D_MOD33_ACTIVO = Activo.rellenarDatos(bd, t, Clave)
            d.D_MOD33_PASIVO = Pasivo.rellenarDatos(bd, t, Clave)
            ' RecorrerAtributosEsquema: one level deep; an empty section (a Nothing array) is skipped, any other Nothing makes the screen's loop throw.
            For Each p In GetType(DEC_ANUAL_DE_CORREDORES).GetProperties()
                Dim v = p.GetValue(d)
                If v Is Nothing AndAlso p.PropertyType.IsArray Then Continue For
                If v Is Nothing Then Throw New NullReferenceException("Sección vacía: " & p.Name)
                ' Arrays are walked element by element, and a single object is wrapped in a
                ' one-element array, so both go through the same inner loop.
                For Each o In If(p.PropertyType.IsArray, CType(v, IEnumerable).Cast(Of Object), {v})
                    ' XmlSerializer writes a member X only when its XSpecified is True. This loop
                    ' turns that flag on for members that hold a value.
                    For Each s In o.GetType.GetProperties.Where(Function(x) x.Name.EndsWith("Specified"))
                        ' Dropping the nine characters of "Specified" gives the name of the member
                        ' it controls. ?. yields Nothing when no such member exists.
                        Dim valor = o.GetType.GetProperty(s.Name.Substring(0, s.Name.Length - 9))?.GetValue(o)
                        ' Values are tested through their ToString output. A zero number gives "0"
                        ' and is therefore written, while an empty string or a default Date, which
                        ' prints as "01/01/0001 0:00:00" under es-ES, stays out. This is why the
                        ' first test finds no DFECINIPOLIZA element.
                        If valor IsNot Nothing AndAlso valor.ToString() <> "" AndAlso valor.ToString <> "01/01/0001 0:00:00" Then s.SetValue(o, True)
                    Next
                Next
            Next
            ' Returning inside Try still runs the Finally block, so the culture is restored on
            ' success as well as on failure.
            Return d
        Finally
            Threading.Thread.CurrentThread.CurrentCulture = cultura
        End Try
    End Function

    ' agregarListadoXML: the section stays Nothing until one element is added.
    Private Shared Function Lista(Of T)(elementos As IEnumerable(Of T)) As T()
        ' The sequence is materialised once, so a query is not run a second time by the Length
        ' check.
        Dim l = elementos.ToArray
        ' An empty array becomes Nothing, so XmlSerializer writes no element for the section and
        ' the Specified loop skips it.
        Return If(l.Length = 0, Nothing, l)
    End Function

    ' The screen's writer: XmlSerializer without xsi/xsd declarations, through an ISO-8859-1 StreamWriter.
    Private Shared Function Serializa(d As DEC_ANUAL_DE_CORREDORES) As Byte()
        ' Mapping the empty prefix to the empty namespace stops XmlSerializer from adding the xsi
        ' and xsd declarations. The first test checks that no "xmlns" appears.
        Dim ns As New XmlSerializerNamespaces
        ns.Add("", "")
        Using ms As New MemoryStream
            ' The XML declaration takes its encoding name from the writer, which gives the
            ' encoding="iso-8859-1" the test expects. Characters such as "ñ" are written as single
            ' bytes.
            Using w As New StreamWriter(ms, Text.Encoding.GetEncoding("iso-8859-1"))
                Call New XmlSerializer(GetType(DEC_ANUAL_DE_CORREDORES)).Serialize(w, d, ns)
            End Using
            ' ToArray is called after the writer's Using block, so everything has been flushed.
            ' ToArray still works after disposing the writer has closed the MemoryStream.
            Return ms.ToArray
        End Using
    End Function
#End Region

    <Fact>
    Public Sub La_declaracion_del_año_se_escribe_en_ISO_8859_1_y_se_lee_con_las_primas_de_los_recibos_y_las_polizas_agrarias()
        ' The company name is kept in a local variable so it can be checked after the context that
        ' created it is gone.
        Dim ciaNombre As String
        ' Data is written in one context and read in a fresh one, so the return sees only saved
        ' rows and no cached objects.
        Using bd = gestionseltefenEntities.NuevoContexto()
            Dim sevilla = AgentePropio(bd, "1") : AgentePropio(bd, "2")
            ' Region code 1 also gives every province in the database a region with a code, which
            ' devolverListadoComunidades needs.
            Dim prov = Provincia(bd, 1)
            Dim cia = Compania(bd, "Norte") : ciaNombre = cia.Nombre
            Dim noVida = Ramo(bd, Familia(bd, False)), vida = Ramo(bd, Familia(bd, True))
            Dim ext = Agente(bd, prov), pf = Persona(bd, False), pj = Persona(bd, True)
            ' Own-network agent, natural person, new business (TRC.E): 100.
            Recibo(bd, cia, noVida, sevilla, pf, "TRC.E", 100, 10, 4)
            ' External agent, legal person, TRC.C, so not new business: 200.
            Recibo(bd, cia, noVida, ext, pj, "TRC.C", 200, 20, 8)
            ' Life branch, external agent, natural person, new business: 50.
            Recibo(bd, cia, vida, ext, pf, "TRC.E", 50, 5, 2)
            ' Own-network agent, legal person: 300, counted as new business in the asserts below.
            PolizaAgraria(bd, cia, sevilla, pj, 300, 30, 12)
        End Using
        Dim xml As Byte()
        Using bd = gestionseltefenEntities.NuevoContexto()
            xml = Serializa(Declaracion(bd, año))
        End Using
        ' Decoding with the same encoding keeps "Compañía" intact, so the company name can be
        ' found in the text.
        Dim texto = Text.Encoding.GetEncoding("iso-8859-1").GetString(xml)
        Assert.StartsWith("<?xml version=""1.0"" encoding=""iso-8859-1""?>", texto)
        Assert.DoesNotContain("xmlns", texto)
        Assert.Contains(ciaNombre, texto)
        ' Reading the bytes back with XmlSerializer shows the file parses, and the asserts below
        ' work on typed values.
        Dim d = CType(New XmlSerializer(GetType(DEC_ANUAL_DE_CORREDORES)).Deserialize(New MemoryStream(xml)), DEC_ANUAL_DE_CORREDORES)

        Dim total = d.D_MOD211_DISTRIBUCION_CARTERA.Single(Function(x) x.NCODDISTRIBUCION = 1)
        ' PF 100 + 50 = 150 and PJ 200 + 300 = 500. The own network (agent "1") has PF 100 from
        ' its receipt and PJ 300 from its agrarian policy.
        Assert.Equal((150D, 500D, 100D, 300D), (total.NVALPRIMAS_VP_PF, total.NVALPRIMAS_VP_PJ, total.NVALREDPROPIA_PF, total.NVALREDPROPIA_PJ))
        Assert.True(total.NVALPRIMAS_VP_PFSpecified And total.NVALREDPROPIA_PJSpecified)
        Dim nueva = d.D_MOD211_DISTRIBUCION_CARTERA.Single(Function(x) x.NCODDISTRIBUCION = 2)
        ' New business for PF is 100 + 50 = 150. For PJ it is only the agrarian 300, because the
        ' 200 TRC.C receipt is left out.
        Assert.Equal((150D, 300D), (nueva.NVALPRIMAS_VP_PF, nueva.NVALPRIMAS_VP_PJ))
        Dim v = d.D_MOD211_VOL_TOTAL_X_ENTIDAD_ASEGURADORA.Single
        Assert.Equal((ciaNombre, "CNorte"), (v.SDESDENOMINACION, v.SCLAVEENT))
        ' Two PF policies and two PJ policies, one of them the agrarian one. Commissions are 10 +
        ' 20 + 5 + 30 = 65 and agents' commissions 4 + 8 + 2 + 12 = 26.
        Assert.Equal({150D, 500D, 150D, 300D, 2D, 2D, 65D, 26D}, {v.NVALPRIMASVT_PF, v.NVALPRIMASVT_PJ, v.NVALPRIMASNP_PF, v.NVALPRIMASNP_PJ, v.NVALPOLIZASVT_PF, v.NVALPOLIZASVT_PJ, v.NVALCOMISION_PER, v.NVALCOMISION_ABO})
        ' Only this test's two families are kept, the year times 10 plus 1 or 2. Each family gives
        ' a portfolio row and a new-business row, four rows in all.
        Dim ramos = d.D_MOD22_23_DISTRIBUCION_CARTERA_RAMOS.Where(Function(x) x.NCODRAMO = año * 10 + 2 OrElse x.NCODRAMO = año * 10 + 1).ToList
        Assert.Equal(4, ramos.Count)
        Assert.All(d.D_MOD24_DISTRIBUCION_TERRITORIAL_CCAA, Sub(x) Assert.Equal(New Date(año, 10, 10), x.TRIMESTRE))
        Assert.Equal(Clave, d.D_MOD00_DATOS_COMPLEMENTARIOS.CLAVE)
        ' An unset optional date (the declarant's policy dates are not configured) is left out, not written as 0001-01-01.
        Assert.DoesNotContain("<DFECINIPOLIZA>", texto)
        ' The non-life new-business shares of individuals and companies are over all new business: 100 + 50 + 300.
        Using bd = gestionseltefenEntities.NuevoContexto()
            Dim n = New UtilidadesXMLCorredores(bd, año).ObtieneDatosEstDGS()
            ' PF 100 / 450 gives 22.22% and PJ 300 / 450 gives 66.67%.
            Assert.Equal((22.22, 66.67), (n.PorcentajeNoVidaNuevaProduccionPF, n.PorcentajeNoVidaNuevaProduccionPJ))
        End Using
    End Sub

    <Fact>
    Public Sub Cuentan_los_recibos_del_año_facturados_a_un_agente_y_los_cobrados_por_la_compania_que_no_tienen_cobertura_inmediata()
        ' The company ids are kept because the company objects belong to the first context.
        Dim idCia, idCiaCobro As Integer
        Using bd = gestionseltefenEntities.NuevoContexto()
            AgentePropio(bd, "1") : AgentePropio(bd, "2")
            Dim cia = Compania(bd, "Sur"), ciaCobro = Compania(bd, "Cobro")
            idCia = cia.idCompania : idCiaCobro = ciaCobro.idCompania
            Dim r = Ramo(bd, Familia(bd, False)), ag = Agente(bd), pf = Persona(bd, False)
            ' The only receipt that counts for the company: billed in the year, to an agent, and
            ' not cancelled.
            Recibo(bd, cia, r, ag, pf, "TRC.E", 100, 10, 4)
            ' A receipt with a cancellation date is left out. The date is saved by the SaveChanges
            ' at the end of the block.
            Recibo(bd, cia, r, ag, pf, "TRC.E", 7, 1, 1).FechaBaja = New Date(año, 6, 1)
            ' Billed a century earlier, so it falls in no test's year.
            Recibo(bd, cia, r, ag, pf, "TRC.E", 11, 1, 1, facturado:=New Date(año - 100, 1, 2))
            ' Left with no agent, so it is not counted.
            Recibo(bd, cia, r, ag, pf, "TRC.E", 13, 1, 1).agentes = Nothing
            Recibo(bd, cia, r, ag, pf, "TRC.E", 17, 1, 1).FechaFacturacion = Nothing
            ' Paid at the insurer (TIPP.CIA): one billed to the agent, one only taking effect in the year.
            Recibo(bd, ciaCobro, r, ag, pf, "TRC.E", 60, 6, 3).idTipoPago = Id(bd, "TIPP.CIA")
            ' Paid at the insurer with no billing date, yet counted because it takes effect in the
            ' year: 40.
            Dim enCompania = Recibo(bd, ciaCobro, r, ag, pf, "TRC.E", 40, 4, 2)
            enCompania.FechaFacturacion = Nothing : enCompania.idTipoPago = Id(bd, "TIPP.CIA")
            bd.SaveChanges()
        End Using
        Using bd = gestionseltefenEntities.NuevoContexto()
            Dim u As New UtilidadesXMLCorredores(bd, año)
            Dim d = u.ObtieneDatosEstDGS("", idCia)
            ' Only the 100 receipt, on one policy, is counted, all of it with immediate cover.
            Assert.Equal((100.0, 1, 100.0, 0.0), (d.PrimasDevengadasTotal, d.NumeroPolizas, d.CoberturaInmediataTotal, d.SinCoberturaInmediataTotal))
            Dim c = u.ObtieneDatosEstDGS("", idCiaCobro)
            ' 60 + 40 = 100, all of it without immediate cover because both receipts are paid at
            ' the insurer.
            Assert.Equal((100.0, 0.0, 100.0), (c.PrimasDevengadasTotal, c.CoberturaInmediataTotal, c.SinCoberturaInmediataTotal))
        End Using
    End Sub

    <Fact>
    Public Sub Cada_familia_de_ramos_da_una_fila_de_cartera_y_otra_de_nueva_produccion_con_su_parte_de_las_primas_no_vida()
        Dim fam As Integer
        Using bd = gestionseltefenEntities.NuevoContexto()
            AgentePropio(bd, "1") : AgentePropio(bd, "2")
            Dim cia = Compania(bd, "Este"), ag = Agente(bd), pf = Persona(bd, False), pj = Persona(bd, True)
            Dim f = Familia(bd, False), otro = Ramo(bd, Familia(bd, True))
            ' fam is the year times 10 plus 2, the value the rows of this family carry as
            ' CodigoRamo.
            Dim r = Ramo(bd, f) : fam = CInt(f.ValorNumerico2)
            ' A family grouped under 0 gives no row of its own, as the first assert checks, yet
            ' its 100 still counts in the non-life PF total used for percentages.
            Dim sinFila = Enumeracion(bd, "FAMDGS.Z" & sufijo, "Sin fila") : sinFila.ValorNumerico2 = 0
            Recibo(bd, cia, r, ag, pf, "TRC.E", 100, 10, 4)
            Recibo(bd, cia, r, ag, pj, "TRC.C", 300, 30, 8)
            Recibo(bd, cia, Ramo(bd, sinFila), ag, pf, "TRC.E", 100, 10, 4)
            ' A life receipt, which appears in neither this family's rows nor its percentages.
            Recibo(bd, cia, otro, ag, pj, "TRC.E", 200, 20, 8)
        End Using
        Using bd = gestionseltefenEntities.NuevoContexto()
            Dim todas = New UtilidadesXMLCorredores(bd, año).devolverListadoRamos()
            Assert.DoesNotContain(todas, Function(x) x.CodigoRamo = 0)
            Dim filas = todas.Where(Function(x) x.CodigoRamo = fam).ToList
            ' Distribution 1 is the portfolio row and distribution 2 the new-business row.
            Assert.Equal({1, 2}, filas.Select(Function(x) x.CodigoDistriRamo))
            Assert.All(filas, Sub(x) Assert.Equal((2, 20, 3), (x.CodigoGrupoRamo, x.CodigoTramo, x.NumListTramo)))
            ' The portfolio holds both receipts of the family: PF 100, PJ 300, commissions 10 + 30
            ' = 40.
            Assert.Equal({100.0, 300.0, 40.0}, {filas(0).PrimasDevengadasPF, filas(0).PrimasDevengadasPJ, filas(0).Comisiones})
            ' New business keeps only the TRC.E receipt, so PJ is 0 and the commission is 10.
            Assert.Equal({100.0, 0.0, 10.0}, {filas(1).PrimasDevengadasPF, filas(1).PrimasDevengadasPJ, filas(1).Comisiones})
            ' Non-life premium of the year: 200 of natural persons, 300 of legal persons (the life branch is left out).
            Assert.Equal({50.0, 100.0}, {filas(0).PorcentajeDevengadasPF, filas(0).PorcentajeDevengadasPJ})
        End Using
    End Sub

    <Fact>
    Public Sub Cada_comunidad_con_primas_declara_las_de_los_agentes_de_sus_provincias_con_su_codigo_DGS()
        Using bd = gestionseltefenEntities.NuevoContexto()
            AgentePropio(bd, "1") : AgentePropio(bd, "2")
            ' Code 7 is written with two digits, as "07".
            Dim prov = Provincia(bd, 7)
            Dim cia = Compania(bd, "Oeste"), ag = Agente(bd, prov), pf = Persona(bd, False), pj = Persona(bd, True)
            Recibo(bd, cia, Ramo(bd, Familia(bd, True)), ag, pf, "TRC.E", 25, 1, 1)
            Recibo(bd, cia, Ramo(bd, Familia(bd, False)), ag, pj, "TRC.C", 75, 1, 1)
            ' The agrarian 100 comes from a natural person and is counted as non-life. The
            ' region's PF total is therefore 25 + 100 = 125 and its PJ total 75.
            PolizaAgraria(bd, cia, ag, pf, 100, 10, 5)
            ' An agent with no address puts its agrarian policy in no region.
            PolizaAgraria(bd, cia, New agentes With {.Codigo = "Y" & sufijo, .Nombre = "Sin dirección"}, pj, 40, 4, 2)
        End Using
        Using bd = gestionseltefenEntities.NuevoContexto()
            ' Single holds because only this test's year has premiums here; regions of other
            ' tests' years return nothing.
            Dim c = New UtilidadesXMLCorredores(bd, año).devolverListadoComunidades().Single
            ' Called directly with a fixed date string; only the region's values are checked.
            Dim fila = DistribucionTerritorialCCAA2024.rellenarDatos(bd, "2024-10-10T00:00:00", Clave, c)
            Assert.Equal(("Comunidad " & sufijo, "07"), (c.ComunidadAutonoma, fila.NCODCCAA))
            ' Shares over the region's whole premium (200): life 25 of natural persons; non-life 100 (agrarian) of natural persons.
            Assert.Equal({125D, 75D, 12.5D, 50D}, {fila.NVALPRIMAS_PF, fila.NVALPRIMAS_PJ, fila.NRATVIDAR_PF, fila.NRATNOVIDA_PF})
        End Using
    End Sub

    <Fact>
    Public Sub El_reparto_de_cartera_va_por_tramos_de_entidades_y_sus_redes_y_coberturas_suman_las_primas_del_listado()
        ' Builds n identical company rows in memory, so no database is used (bd is Nothing below).
        ' Each row has PF 100 = 90 + 10 in cover and 60 + 40 in network, and PJ 50.
        Dim cias = Function(n As Integer) Enumerable.Range(1, n).Select(Function(i) New DatosEstDGS With {
            .PrimasDevengadasPF = 100, .PrimasDevengadasPJ = 50, .RedPropiaPF = 60, .RedPropiaPJ = 50, .ColaboradoresExternosPF = 40, .ColaboradoresExternosPJ = 0,
            .CoberturaInmediataPF = 90, .CoberturaInmediataPJ = 50, .SinCoberturaInmediataPF = 10, .SinCoberturaInmediataPJ = 0,
            .PrimasDevengadasNuevaProduccionPF = 30, .PrimasDevengadasNuevaProduccionPJ = 20, .RedPropiaNuevaProduccionPF = 30, .RedPropiaNuevaProduccionPJ = 5,
            .ColaboradoresExternosNuevaProduccionPF = 0, .ColaboradoresExternosNuevaProduccionPJ = 15,
            .CoberturaInmediataNuevaProduccionPF = 30, .CoberturaInmediataNuevaProduccionPJ = 20}).ToList
        ' Company counts map to bands: 0 to 3 give "1", 4 to 6 give "2", 7 to 15 give "3", and 16
        ' gives "4".
        Dim tramos = {0, 3, 4, 6, 7, 15, 16}.Select(Function(n) DistribucionCartera.rellenarDatos(Nothing, "2024-10-10T00:00:00", Clave, cias(n), 1).NCODNUMENTIDADES)
        Assert.Equal({"1", "1", "2", "2", "3", "3", "4"}, tramos)
        For Each tipo In {1, 2}
            ' With two companies, type 1 sums whole premiums (PF 200, PJ 100) and type 2 new
            ' business (PF 60, PJ 40).
            Dim r = DistribucionCartera.rellenarDatos(Nothing, "2024-10-10T00:00:00", Clave, cias(2), tipo)
            Assert.Equal(CShort(tipo), r.NCODDISTRIBUCION)
            Assert.Equal(If(tipo = 1, {200D, 100D}, {60D, 40D}), {r.NVALPRIMAS_VP_PF, r.NVALPRIMAS_VP_PJ})
            ' The cover and no-cover columns add up to the total, for example 180 + 20 = 200 for
            ' PF.
            Assert.Equal({r.NVALPRIMAS_VP_PF, r.NVALPRIMAS_VP_PJ}, {r.NVALPRIMASCOBERTURA_PF + r.NVALPRIMASSINCOBERTURA_PF, r.NVALPRIMASCOBERTURA_PJ + r.NVALPRIMASSINCOBERTURA_PJ})
            ' The three network columns also add up to the total, so the external collaborators'
            ' share lands in the auxiliary and other columns.
            Assert.Equal({r.NVALPRIMAS_VP_PF, r.NVALPRIMAS_VP_PJ}, {r.NVALREDPROPIA_PF + r.NVALREDAUXILIARES_PF + r.NVALREDOTROS_PF, r.NVALREDPROPIA_PJ + r.NVALREDAUXILIARES_PJ + r.NVALREDOTROS_PJ})
        Next
    End Sub

    <Fact>
    Public Sub La_cuenta_de_perdidas_y_ganancias_suma_los_apuntes_del_año_de_cada_grupo_de_cuentas_sin_la_regularizacion()
        Using bd = gestionseltefenEntities.NuevoContexto()
            AgentePropio(bd, "1") : AgentePropio(bd, "2")
            ' The entries need a user with a group, so the test creates both.
            Dim u As New usuarios With {.Usuario = "d" & sufijo, .SHA1Passwd = "x", .gruposusuarios = New gruposusuarios With {.Nombre = "G" & sufijo}}
            Dim e As New ejercicioscontables With {.Descripcion = "E" & sufijo, .FechaInicio = New Date(año, 1, 1), .FechaFin = New Date(año, 12, 31), .FechaApertura = Now}
            ' Four final accounts of the year's fiscal year, keyed by account number so entries
            ' can refer to them by number.
            Dim ctas = {"7050000001", "6400000001", "6290000001", "7690000001"}.ToDictionary(Function(n) n, Function(n) New cuentas With {.NumeroCuenta = n, .Denominacion = "Cuenta " & n, .EsCuentaFinal = True, .ejercicioscontables = e})
            ' Adds one entry with its lines; each tuple is (account, debit, credit).
            Dim asiento = Sub(fecha As Date, tipo As Integer, movs As (String, Decimal, Decimal)())
                              Dim a As New asientos With {.Fecha = fecha, .FechaIntroduccion = Now, .Tipo = tipo, .usuarios = u, .ejercicioscontables = e}
                              For Each m In movs : a.apuntes.Add(New apuntes With {.cuentas = ctas(m.Item1), .Debe = m.Item2, .Haber = m.Item3, .Concepto = "Prueba"}) : Next
                              bd.asientos.AddObject(a)
                          End Sub
            ' An ordinary entry: income 1000 and 20 on the credit side, expenses 300 and 50 on the
            ' debit side.
            asiento(New Date(año, 3, 1), 0, {("7050000001", 0D, 1000D), ("6400000001", 300D, 0D), ("6290000001", 50D, 0D), ("7690000001", 0D, 20D)})
            ' A type 2 entry at year end that cancels the 1000. Counting it would bring NVALCPG01
            ' to 0.
            asiento(New Date(año, 12, 31), 2, {("7050000001", 1000D, 0D)})
            ' A century earlier, so its 500 is left out.
            asiento(New Date(año - 100, 1, 1), 0, {("7050000001", 0D, 500D)})
            bd.SaveChanges()
        End Using
        Using bd = gestionseltefenEntities.NuevoContexto()
            Dim u As New UtilidadesXMLCorredores(bd, año)
            Dim r = CuentaPerdidasGanancias.rellenarDatos(bd, "2024-10-10T00:00:00", Clave, u)
            ' Debits come out negative: 1000 - 50 - 300 = 650, and 650 + 20 = 670.
            Assert.Equal({1000D, -50D, -300D, 650D, 20D, 670D}, {r.NVALCPG01, r.NVALCPG08, r.NVALCPG12, r.NVALCPG22, r.NVALCPG23, r.NVALCPG31})
            ' The investment return's valuation counts the 769 income once: 1000 + 20 - 50.
            Assert.Equal(970D, Inversion.rellenarDatos(bd, "2024-10-10T00:00:00", Clave, u).NVALVALORACF)
        End Using
    End Sub
End Class
