' Lists agents in grid gc and, for the agents selected there, builds two agrarian policy summaries
' from vf_polagrextendidas and shows them through print templates. ObtieneBD creates the context
' kept in bd. EstableceDCPrincipal then fills the default filters, loads the agents and offers a
' single action with id 1, which ucInformeAgrario_EjecutarAccion runs. That handler filters
' policies by accounting year, selected agents, proposal cut-off date and period, tags herbaceous,
' olive and wine-grape lines with a season group, and sums premiums and commissions per group. The
' same filtered policies feed both reports, first split by line code and season, then merged by
' crop.
Imports System.Data.Objects.SqlClient
Imports bdGestionSeltefen
Imports Eiac
Imports DevExpress.Xpf.Docking
Imports DevExpress.Xpf.Core
Imports Jalberen.TsStd
Imports Jalberen.TsBD
Imports Jalberen.TsBDTsGestion
Imports tsWPF.Comun
Imports DevExpress.Xpf.Bars
Imports System.IO.Path
Imports DevExpress.Xpf.Grid
Imports DevExpress.Spreadsheet
Imports tsWPF
Imports System.Data.Objects

Public Class ucInformeAgrario
    Inherits tsWPF.tsUserControl

    ''' <summary>
    ''' Context created by ObtieneBD; ObtieneAgentes, ObtienePermisos and the report action all read
    ''' it, so it must be set before any of them runs.
    ''' </summary>
    Dim bd As gestionseltefenEntities

    Public Overrides ReadOnly Property idRegistroAplicacionActual() As String
        Get
            Return "ExcelInformeAgrario"
        End Get
    End Property

    Public Overrides ReadOnly Property DescripcionRegistro() As String
        Get
            Return "Excel Informe Agrario"
        End Get
    End Property

    Public Overrides ReadOnly Property NombreTablaBase() As String
        Get
            Return ""
        End Get
    End Property

    Public Sub New()

        ' Llamada necesaria para el diseñador.
        InitializeComponent()

        ' Agregue cualquier inicialización después de la llamada a InitializeComponent().

    End Sub

    Public Overrides Sub EstableceDataContextSecundarios(Optional ByVal Background As Boolean = False)
    End Sub

    Public Overrides Sub EstableceTitulo()
        docPanel.Caption = "Polizas Agrarios"
    End Sub

    Public Overrides Sub Cargado()
        ' Columns come from the agentes type, matching the rows that ObtieneAgentesAsync later
        ' places in gc.
        AgregaTodosCampos(gc, GetType(agentes), False, True)
        HabilitarRefresco = True
        GridSeleccion = gc
    End Sub

    ''' <summary>
    ''' Queries the bd field rather than its arguments, so ObtieneBD must have run first. The list
    ''' is built with ToList so it is complete before it is handed back from the Task.Run in
    ''' ObtieneAgentesAsync.
    ''' </summary>
    Public Function ObtieneAgentes(ByRef DataContext As Object, BackGround As Boolean) As List(Of agentes)
        Dim lag As List(Of agentes) = Nothing
        lag = (From a In bd.agentes Order By a.Nombre Select a).ToList
        Return lag
    End Function

    Public Overrides Function EstableceDCPrincipal(Optional ByVal Background As Boolean = False, Optional ByVal FuerzaNuevo As Boolean = False, Optional Refrescar As Boolean = False) As Comun.EstadosAplicacion

        ' Default filters: the current year as accounting year, and today as the latest proposal
        ' date a policy may have to be included.
        teAño.EditValue = Date.Now.Year
        txtFechaMaxInlusionPoliza.EditValue = Date.Now

        ' Not awaited: ObtieneAgentesAsync is an Async Sub, so this method returns Edicion while
        ' the agents may still be loading.
        ObtieneAgentesAsync(bd, Background)

        Dim lad As New List(Of Accion)
        ' Id 1 is the only case handled in ucInformeAgrario_EjecutarAccion; it is preselected in
        ' the action selector.
        lad.Add(New Accion() With {.idAccion = 1, .Descripcion = "GENERAR Informe Agrario"})

        Me.ContenedorAplicacion.cbAcciones.ItemsSource = lad
        Me.ContenedorAplicacion.beAcciones.EditValue = lad.First.idAccion

        Return Comun.EstadosAplicacion.Edicion

    End Function

    Public Async Sub ObtieneAgentesAsync(bd As gestionseltefenEntities, Background As Boolean)
        Try
            Dim lag As New List(Of agentes)
            ' In background mode the query runs on a worker thread while the container is
            ' disabled. Otherwise it runs on the UI thread behind the splash screen, and the
            ' screen blocks until it finishes.
            If Background Then
                Me.ContenedorAplicacion.IsEnabled = False
                Await Task.Run(Sub() lag = ObtieneAgentes(bd, Background))
            Else
                If Not DXSplashScreen.IsActive Then DXSplashScreen.Show(Of SplashScreenJalberen)()
                DXSplashScreen.SetState("Buscando agentes ...")
                lag = ObtieneAgentes(bd, Background)
            End If
            ' Back on the UI thread after the Await, so the grid and DataContext can be set
            ' directly.
            gc.ItemsSource = lag
            Me.DataContext = lag
        Catch ex As Exception
            FuncionesDinamicas.ErrorNoControladoAp(Me, ex)
            If DXSplashScreen.IsActive Then DXSplashScreen.Close()
            DXMessageBox.Show(ex.Message, "Error")
        Finally
            ' Runs on success and on error, re-enabling the container that background mode
            ' disabled and closing any splash screen left open.
            Me.ContenedorAplicacion.IsEnabled = True
            If DXSplashScreen.IsActive Then DXSplashScreen.Close()
        End Try
    End Sub

    Public Overrides Function ObtieneBD() As Object
        bd = gestionseltefenEntities.NuevoContexto(False, False, True, Nothing, True, Nothing)
        Return bd
    End Function

    Public Overrides Function ObtienePermisos() As tsWPF.Permisos
        Dim p As tsWPF.Permisos = bdGestionSeltefen.Utilidades.ObtienePermisos(bd, "AP.SEG-AGRARIOS", Utilidades.dsc.idUsuario)
        ' Rights come from the AP.SEG-AGRARIOS entry for the current user; deleting and creating
        ' are then switched off whatever that entry grants.
        p.Eliminar = False
        p.Nuevos = False
        Return p
    End Function

    Private Sub ucInformeAgrario_EjecutarAccion(sender As Object, e As DevExpress.Xpf.Bars.ItemClickEventArgs, idAccion As Integer) Handles Me.EjecutarAccion

        Dim anoImpositivo As String
        Dim añoContable As Object
        Dim p As List(Of vf_polagrextendidas)
        Dim lig As IEnumerable(Of agentes)
        Dim ia As List(Of InformesAgrarios)
        Dim inf As InformesAgrarios
        Dim lia As List(Of LinInformesAgrarios)
        Dim grupos As IEnumerable(Of IGrouping(Of String, vf_polagrextendidas))
        Dim idp As Integer

        Select Case idAccion

            ' Genera Informes 
            Case 1

                Try

                    ' Obtiene los valores de los filtros 
                    '-----------------------------------
                    anoImpositivo = teAño.Text
                    añoContable = tePeriodo.EditValue
                    ' Selected agent rows; their ids are copied into a plain list so the Contains
                    ' below can be translated into the database query.
                    lig = gc.ElementosSeleccionados.Cast(Of agentes)

                    Dim idsAgentes As New List(Of Integer)
                    For Each a In lig
                        idsAgentes.Add(a.idAgente)
                    Next

                    If Not DXSplashScreen.IsActive Then DXSplashScreen.Show(Of SplashScreenJalberen)()
                    DXSplashScreen.SetState("Generando Informe ...")

                    ' Obtiene la Polizas a informar 
                    '-----------------------------
                    Dim año As Integer = CInt(anoImpositivo)
                    ' The year text was converted with CInt just above; a non-numeric value throws
                    ' and ends in the Catch, which shows the message.
                    Dim fechaMaxima As Date = txtFechaMaxInlusionPoliza.EditValue
                    ' The whole filter runs in the database, and only policies with a proposal
                    ' date on or before the cut-off are kept. With no agents selected, idsAgentes is
                    ' empty and no policies match.
                    p = (From x In bd.vf_polagrextendidas Where (x.anoContable = año AndAlso idsAgentes.Contains(x.idAgente)) AndAlso x.fechaPropuesta.HasValue AndAlso x.fechaPropuesta <= fechaMaxima).ToList
                    ' The period selector narrows the database result in memory by
                    ' trimestreContable; quarters 1 and 2 form the first semester, 3 and 4 the
                    ' second. A caption not listed here leaves p unchanged, the same as Año
                    ' Completo.
                    If añoContable <> "Año Completo" Then
                        Select Case añoContable
                            Case "1er Trimestre" : p = (From x In p Where x.anoContable = año AndAlso x.trimestreContable = 1).ToList
                            Case "2do Trimestre" : p = (From x In p Where x.anoContable = año AndAlso x.trimestreContable = 2).ToList
                            Case "3er Trimestre" : p = (From x In p Where x.anoContable = año AndAlso x.trimestreContable = 3).ToList
                            Case "4do Trimestre" : p = (From x In p Where x.anoContable = año AndAlso x.trimestreContable = 4).ToList
                            Case "1er semestre" : p = (From x In p Where x.anoContable = año AndAlso (x.trimestreContable = 1 OrElse x.trimestreContable = 2)).ToList
                            Case "2do semestre" : p = (From x In p Where x.anoContable = año AndAlso (x.trimestreContable = 3 OrElse x.trimestreContable = 4)).ToList
                        End Select
                    End If

                    ' Calcula el Grupo 
                    '-----------------
                    For Each d In (From x In p Where x.PlanLinea.Substring(3, 3) = "309").ToList
                        ' Characters 3 to 5 of PlanLinea pick the crop line (309, 314 or 312), and
                        ' a PlanLinea shorter than six characters throws. Policies on other lines
                        ' keep their own Grupo and PlanLineaDescripcion.
                        d.PlanLineaDescripcion = "HERBACEOS"
                        ' Season split by policy date against 1 January of the selected year. With
                        ' year 2024, a policy dated 15 November 2023 becomes HERBACEOS OTOÑO and
                        ' one dated 10 March 2024 becomes HERBACEOS PRIMAVERA.
                        If d.fechaPoliza < New Date(anoImpositivo, 1, 1) Then
                            d.Grupo = "HERBACEOS OTOÑO"
                        Else
                            d.Grupo = "HERBACEOS PRIMAVERA"
                        End If
                    Next
                    For Each d In (From x In p Where x.PlanLinea.Substring(3, 3) = "314").ToList
                        d.PlanLineaDescripcion = "OLIVAR"
                        If d.fechaPoliza < New Date(anoImpositivo, 1, 1) Then
                            d.Grupo = "OLIVAR OTOÑO"
                        Else
                            d.Grupo = "OLIVAR PRIMAVERA-VERANO"
                        End If
                    Next
                    For Each d In (From x In p Where x.PlanLinea.Substring(3, 3) = "312").ToList
                        d.PlanLineaDescripcion = "UVA"
                        If d.fechaPoliza < New Date(anoImpositivo, 1, 1) Then
                            d.Grupo = "UVA DE VINO OTOÑO"
                        Else
                            d.Grupo = "UVA DE VINO PRIMAVERA"
                        End If
                    Next

                    ' First report: one InformesAgrarios whose DatosLineas holds one line per
                    ' group.
                    ia = New List(Of InformesAgrarios)
                    inf = New InformesAgrarios
                    ia.Add(inf)
                    lia = New List(Of LinInformesAgrarios)
                    inf.DatosLineas = lia
                    ' Key is the six-character line code followed by the season group, so autumn
                    ' and spring policies of one line give separate rows. Ordering by the key
                    ' sorts by line code, then by season text.
                    grupos = p.GroupBy(Function(x) x.PlanLinea.Substring(0, 6) & x.Grupo)
                    For Each ga In grupos.OrderBy(Function(x) x.Key)
                        Dim la As New LinInformesAgrarios
                        lia.Add(la)
                        ' Code, group, description and company are read from the first policy of
                        ' the group, so if a group mixes companies only the first one's is shown.
                        la.CodLinea = ga(0).PlanLinea.Substring(0, 6)
                        la.GruLinea = ga(0).Grupo
                        la.DesLinea = ga(0).PlanLineaDescripcion
                        la.Compania = ga(0).Compania
                        ' Each sum skips policies whose value is Nothing, and where two fields are
                        ' added a policy with either one Nothing adds nothing to that total.
                        ' Totals are rounded to two decimals away from zero, e.g. 12.345 becomes
                        ' 12.35, before being stored as Double.
                        la.NumPolizas = ga.Count
                        la.PrimaNetaCalculo = CDbl(Math.Round(Decimal.Parse(CStr(ga.Sum(Function(x) x.primaComercialNeta).Value)), 2, MidpointRounding.AwayFromZero))
                        la.ComAgentes = CDbl(Math.Round(Decimal.Parse(CStr(ga.Sum(Function(x) x.comisionesComisionAgente + x.comisionesIncentivoAgente).Value)), 2, MidpointRounding.AwayFromZero))
                        la.ComAgentesPrev = CDbl(Math.Round(Decimal.Parse(CStr(ga.Sum(Function(x) x.previstasComisionAgente + x.previstasIncentivoAgente).Value)), 2, MidpointRounding.AwayFromZero))
                        la.TotComCob = CDbl(Math.Round(Decimal.Parse(CStr(ga.Sum(Function(x) x.totalComisiones).Value)), 2, MidpointRounding.AwayFromZero))
                        la.TotComPrev = CDbl(Math.Round(Decimal.Parse(CStr(ga.Sum(Function(x) x.totalPrevistas).Value)), 2, MidpointRounding.AwayFromZero))
                        ' Own commission is the collected total minus the agents' share, e.g.
                        ' 100.50 - 60.25 = 40.25; the next line does the same with the forecast
                        ' figures.
                        la.ComSeltefen = CDbl(Math.Round(Decimal.Parse(CStr(la.TotComCob - la.ComAgentes)), 2, MidpointRounding.AwayFromZero))
                        la.ComSeltefenPrev = CDbl(Math.Round(Decimal.Parse(CStr(la.TotComPrev - la.ComAgentesPrev)), 2, MidpointRounding.AwayFromZero))
                    Next

                    ' Muestra el informe por grupos 
                    '------------------------------
                    For Each d In (From x In p Where x.PlanLinea.Substring(3, 3) = "309").ToList
                        ' Runs after the first report is built: it drops the season from the group
                        ' so the second grouping merges the autumn and spring rows of each crop.
                        ' Doing this earlier would lose the season split in the first report.
                        d.Grupo = "HERBACEOS"
                    Next
                    For Each d In (From x In p Where x.PlanLinea.Substring(3, 3) = "314").ToList
                        d.Grupo = "OLIVAR"
                    Next
                    For Each d In (From x In p Where x.PlanLinea.Substring(3, 3) = "312").ToList
                        d.Grupo = "UVA DE VINO"
                    Next

                    ' Muestra el informe 
                    idp = bd.plantillas.First(Function(x) x.Codigo = "GUIVICRES18").idPlantilla
                    Informes.MuestraImpresos(bd, idp, ia, GrupoDocumentos, Comun.dm.DockController)

                    ia = New List(Of InformesAgrarios)
                    inf = New InformesAgrarios
                    ia.Add(inf)
                    lia = New List(Of LinInformesAgrarios)
                    inf.DatosLineas = lia
                    ' The second report groups by Grupo alone, so CodLinea and DesLinea stay
                    ' unset. Policies outside the three crop lines group by whatever Grupo they
                    ' already carried.
                    grupos = p.GroupBy(Function(x) x.Grupo)
                    For Each ga In grupos.OrderBy(Function(x) x.Key)
                        Dim la As New LinInformesAgrarios
                        lia.Add(la)
                        la.GruLinea = ga(0).Grupo
                        la.Compania = ga(0).Compania
                        la.NumPolizas = ga.Count
                        la.PrimaNetaCalculo = CDbl(Math.Round(Decimal.Parse(CStr(ga.Sum(Function(x) x.primaComercialNeta).Value)), 2, MidpointRounding.AwayFromZero))
                        la.ComAgentes = CDbl(Math.Round(Decimal.Parse(CStr(ga.Sum(Function(x) x.comisionesComisionAgente + x.comisionesIncentivoAgente).Value)), 2, MidpointRounding.AwayFromZero))
                        la.ComAgentesPrev = CDbl(Math.Round(Decimal.Parse(CStr(ga.Sum(Function(x) x.previstasComisionAgente + x.previstasIncentivoAgente).Value)), 2, MidpointRounding.AwayFromZero))
                        la.TotComCob = CDbl(Math.Round(Decimal.Parse(CStr(ga.Sum(Function(x) x.totalComisiones).Value)), 2, MidpointRounding.AwayFromZero))
                        la.TotComPrev = CDbl(Math.Round(Decimal.Parse(CStr(ga.Sum(Function(x) x.totalPrevistas).Value)), 2, MidpointRounding.AwayFromZero))
                        la.ComSeltefen = CDbl(Math.Round(Decimal.Parse(CStr(la.TotComCob - la.ComAgentes)), 2, MidpointRounding.AwayFromZero))
                        la.ComSeltefenPrev = CDbl(Math.Round(Decimal.Parse(CStr(la.TotComPrev - la.ComAgentesPrev)), 2, MidpointRounding.AwayFromZero))
                    Next
                    ' bd.plantillas.First throws if the template code is missing, here and for the
                    ' first report; the Catch then closes the splash screen and shows the message.
                    idp = bd.plantillas.First(Function(x) x.Codigo = "GUIVICRES18_2").idPlantilla
                    Informes.MuestraImpresos(bd, idp, ia, GrupoDocumentos, Comun.dm.DockController)

                    ' Reached only after both reports were handed to MuestraImpresos.
                    If DXSplashScreen.IsActive Then DXSplashScreen.Close()

                Catch ex As Exception
                    If DXSplashScreen.IsActive Then DXSplashScreen.Close()
                    DXMessageBox.Show(ex.Message, "Atención")
                End Try

        End Select

    End Sub

    Private Sub ucInformeAgrario_Enlazar(Celda As EditGridCellData, Defecto As Boolean) Handles Me.Enlazar
    End Sub

End Class
