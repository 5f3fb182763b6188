' Drives the editor for one agricultural insurance policy, built on a tsUserControl base that
' calls the overridden hooks. ObtieneBD creates the shared context bd, EstableceDCPrincipal loads
' or creates the policy and binds its child grids, and EstableceDataContextSecundarios fills the
' lookup combos from the same context. Field validation normalises the tax id and postal code of
' the policyholder. Before a save, a change of agent asks for confirmation and then re-splits the
' expected and collected commissions, including the commission history rows. After a save, the new
' id is kept and the control refreshes.
Option Explicit On
Option Strict Off
Imports System.Windows
Imports DevExpress.Xpf
Imports DevExpress.Xpf.Core
Imports DevExpress.Xpf.Grid
Imports DevExpress.Xpf.Printing
Imports System.Data.Objects.SqlClient
Imports tsl5
Imports bdGestionSeltefen
Imports tsWPF
''' <summary>
''' Interaction logic for ucPolizaAgrario.xaml
''' </summary>
Partial Public Class ucPolizaAgrario
    Inherits tsUserControl

    ''' <summary>
    ''' The only context for loading, lookups and saving edits. It is set in ObtieneBD, so every
    ''' method below that reads bd needs that call to have run first.
    ''' </summary>
    Private bd As gestionseltefenEntities
    Private doc As documentospolizasagrario
    ''' <summary>
    ''' Nothing means the control opens a new policy. A value means that policy is loaded from the
    ''' database.
    ''' </summary>
    Friend _idPolizaAgrario As Nullable(Of Int32)

    Public Sub New(Optional idPolizaAgrario As Nullable(Of Int32) = Nothing)
        Me.InitializeComponent()
        _idPolizaAgrario = idPolizaAgrario
    End Sub

    ''' <summary>
    ''' Key of the record being shown. A new policy gives "Poliza.Nuevo", and a loaded policy with
    ''' id 42 gives "PolizaAG.42". DirectCast throws if DataContext is not a polizasagrario.
    ''' </summary>
    Public Overrides ReadOnly Property idRegistroAplicacionActual() As String

        Get
            If Estado = Comun.EstadosAplicacion.Nuevo Then
                Return "Poliza.Nuevo"
            Else
                Return "PolizaAG." & DirectCast(DataContext, polizasagrario).idPolizaAgrario.ToString
            End If

        End Get

    End Property

    Public Overrides ReadOnly Property DescripcionRegistro() As String
        Get
            Return "PolizaAgrario"
        End Get
    End Property
    Public Overrides ReadOnly Property NombreTablaBase() As String
        Get
            Return "polizasagrario"
        End Get
    End Property

    ''' <summary>
    ''' Reads pol from DataContext, so it expects EstableceDCPrincipal to have set the policy
    ''' already.
    ''' </summary>
    Public Overrides Sub EstableceDataContextSecundarios(Optional Background As Boolean = False)

        Dim pol As polizasagrario = DataContext
        cbPlanLinea.ItemsSource = bd.planeslineas.ToList
        cbColectivo.ItemsSource = bd.colectivos.ToList
        ' Inactive companies, agents and subagents are left out unless the policy points at them,
        ' so a value already on the policy still shows in its combo. These three queries are not
        ' materialised, so they run when the combo enumerates them.
        cbCompania.ItemsSource = bd.companias.Where(Function(x) x.FechaBaja Is Nothing Or x.idCompania = pol.idCia)
        cbAgente.ItemsSource = bd.agentes.Where(Function(x) x.FechaBaja Is Nothing Or x.idAgente = pol.idAgente).OrderBy(Function(x) x.Nombre)
        cbSubAgente.ItemsSource = bd.subagentes.Where(Function(x) x.FechaBaja Is Nothing Or x.idSubagente = pol.idSubagente)
        ' Each enumeration combo shows only the values of one group code.
        cbCausaSiniestro.ItemsSource = bd.enumeraciones.Where(Function(x) x.gruposenumeraciones.Grupo = "CAUSIN").ToList
        cbTipoModificacion.ItemsSource = bd.enumeraciones.Where(Function(x) x.gruposenumeraciones.Grupo = "MODPOLAGRA").ToList
        cbTipoGestion.ItemsSource = bd.enumeraciones.Where(Function(x) x.gruposenumeraciones.Grupo = "TGP").ToList
        cbPlanLineasAgrario.ItemsSource = bd.planeslineas.ToList
        cbAgenteHC.ItemsSource = bd.agentes.OrderBy(Function(x) x.Nombre).ToList

    End Sub


    Public Overrides Sub EstableceTitulo()

        docpanel.Caption = "Poliza Agrario"

    End Sub

    Public Overrides Sub Cargado()

    End Sub

    ''' <summary>
    ''' Picks between a new, unsaved policy (state Nuevo) and the stored one (state NormalSinAyuda).
    ''' Then it binds the five child grids to the policy's navigation collections, so rows edited in
    ''' the grids belong to the tracked policy and are saved with it.
    ''' </summary>
    Public Overrides Function EstableceDCPrincipal(Optional Background As Boolean = False, Optional FuerzaNuevo As Boolean = False, Optional Refrescar As Boolean = False) As Comun.EstadosAplicacion

        Dim Resultado As Comun.EstadosAplicacion
        Dim pol As polizasagrario

        ' FuerzaNuevo wins over a set id.
        If FuerzaNuevo OrElse Not _idPolizaAgrario.HasValue Then

            pol = New polizasagrario

            Resultado = Comun.EstadosAplicacion.Nuevo

        Else

            ' First throws if no policy has this id.
            pol = (From po In bd.polizasagrario
                  Where po.idPolizaAgrario = _idPolizaAgrario.Value
                  Select po).First

            ' The percentage boxes are filled only for a loaded policy. A new policy leaves them
            ' as they were.
            CalculaPorcentajesComisionesCobradas(pol)
            CalculaPorcentajesComisionesPrevistas(pol)

            Resultado = tsWPF.Comun.EstadosAplicacion.NormalSinAyuda

        End If

        ' The grids bind straight to the entity collections, not to copies.
        gcHistoricoComisiones.ItemsSource = pol.historicocomisiones

        gcSiniestros.ItemsSource = pol.actassiniestrosagrario

        gcModificaciones.ItemsSource = pol.modificacionespolizasagrario

        gcRegularizaciones.ItemsSource = pol.regularizacion

        gcDocumentos.ItemsSource = pol.documentospolizasagrario
        ' DataContext is set last, after the grids are bound.
        DataContext = pol
        Return Resultado

    End Function

    ''' <summary>
    ''' The two flags and two Nothing values are passed through unchanged. The context is kept in bd
    ''' for the rest of the control.
    ''' </summary>
    Public Overrides Function ObtieneBD() As Object

        bd = gestionseltefenEntities.NuevoContexto(False, False, True, Nothing, True, Nothing)
        Return bd

    End Function

    ''' <summary>
    ''' Rights come from the "AP.SEG-AGRARIOS" key for the current user.
    ''' </summary>
    Public Overrides Function ObtienePermisos() As tsWPF.Permisos

        Dim perm = bdGestionSeltefen.Utilidades.ObtienePermisos(bd, "AP.SEG-AGRARIOS", bdGestionSeltefen.Utilidades.dsc.idUsuario)
        ' Delete and create are switched off whatever the stored rights say, so this screen only
        ' edits existing policies.
        perm.Eliminar = False
        perm.Nuevos = False
        Return perm

    End Function

    ''' <summary>
    ''' On entering the normal editing state, the commission history grid becomes read-only for
    ''' users without the modify right on the "AP.ADMINISTRADORES" key. Other users keep the grid
    ''' editable.
    ''' </summary>
    Private Sub ucPolizaAgrario_EstadoCambiado(EstadoAnterior As Comun.EstadosAplicacion, EstadoNuevo As Comun.EstadosAplicacion) Handles Me.EstadoCambiado

        Select Case EstadoNuevo
            Case Comun.EstadosAplicacion.NormalSinAyuda
                Dim pol As polizasagrario = DataContext
                Dim perm = bdGestionSeltefen.Utilidades.ObtienePermisos(bd, "AP.ADMINISTRADORES", bdGestionSeltefen.Utilidades.dsc.idUsuario)
                If Not perm.Modificar Then
                    EstableceSoloLectura(gcHistoricoComisiones, True)
                End If
        End Select

    End Sub

    ''' <summary>
    ''' Shows each collected amount as a percentage of the net commercial premium. For example, 50
    ''' over a premium of 1000 shows 5. The result goes into the Text property through implicit
    ''' conversion, which Option Strict Off allows.
    ''' </summary>
    Private Sub CalculaPorcentajesComisionesCobradas(polizaAgrario As polizasagrario)

        tePorcentajeComisionIncentivoAgente.Text = polizaAgrario.comisionesIncentivoAgente / polizaAgrario.primaComercialNeta * 100
        tePorcentajeComisionComisionAgente.Text = polizaAgrario.comisionesComisionAgente / polizaAgrario.primaComercialNeta * 100
        tePorcentajeComisionIncentivoSeltefen.Text = polizaAgrario.comisionesIncentivoSeltefen / polizaAgrario.primaComercialNeta * 100
        tePorcentajeComisionComisionSeltefen.Text = polizaAgrario.comisionesComisionSeltefen / polizaAgrario.primaComercialNeta * 100
        tePorcentajeComisionComisionNIFNuevo.Text = polizaAgrario.comisionesNIFNuevo / polizaAgrario.primaComercialNeta * 100
        tePorcentajeComisionTomadorPropio.Text = polizaAgrario.comisionesTomadorPropio / polizaAgrario.primaComercialNeta * 100
        tePorcentajeTotalComisiones.Text = polizaAgrario.totalComisiones / polizaAgrario.primaComercialNeta * 100

    End Sub

    ''' <summary>
    ''' Does the same for the expected amounts: 30 expected over a premium of 600 shows 5.
    ''' </summary>
    Private Sub CalculaPorcentajesComisionesPrevistas(polizaAgrario As polizasagrario)

        tePorcentajePrevistaIncentivoAgente.Text = polizaAgrario.previstasIncentivoAgente / polizaAgrario.primaComercialNeta * 100
        tePorcentajePrevistaComisionAgente.Text = polizaAgrario.previstasComisionAgente / polizaAgrario.primaComercialNeta * 100
        tePorcentajePrevistaIncentivoSeltefen.Text = polizaAgrario.previstasIncentivoSeltefen / polizaAgrario.primaComercialNeta * 100
        tePorcentajePrevistaComisionSeltefen.Text = polizaAgrario.previstasComisionSeltefen / polizaAgrario.primaComercialNeta * 100
        tePorcentajePrevistaComisionNIFNuevo.Text = polizaAgrario.previstasNIFNuevo / polizaAgrario.primaComercialNeta * 100
        tePorcentajePrevistaTomadorPropio.Text = polizaAgrario.previstasTomadorPropio / polizaAgrario.primaComercialNeta * 100
        tePorcentajeTotalPrevista.Text = polizaAgrario.totalPrevistas / polizaAgrario.primaComercialNeta * 100

    End Sub

    ''' <summary>
    ''' Runs for every bound editor. The field path comes from the PropiedadesTS of the editor's
    ''' parent, reached by late binding. Any exception is turned into a critical validation error
    ''' for that field.
    ''' </summary>
    Private Sub ucPolizaAgrario_ValidarControl(sender As Object, e As DevExpress.Xpf.Editors.ValidationEventArgs, ByRef ErrorValidacion As tsWPF.ErrorValidacion, ByRef ValorOriginalCambiado As Object) Handles Me.ValidarControl

        ' Declared outside the Try so the Catch can still build the error key.
        Dim pt As PropiedadesTS = sender.parent.propiedadests

        Try

            If pt IsNot Nothing Then

                ' Clears the error left by an earlier run for this field, so the error stays only
                ' if this run fails again.
                ErroresValidacion.EliminaError("validando-" & pt.NombreCampo)

                Dim pol As polizasagrario = DataContext

                ' The policyholder (on a new policy) and the address entity are created before any
                ' of their fields is written, so nested bindings have a target.
                If pt.NombreCampo.StartsWith("entidades.") AndAlso pol.entidades Is Nothing Then pol.entidades = New entidades
                ' This is the other check that uses StartsWith. Like the one above it, it is
                ' case-sensitive, while the Select below compares in lower case.
                If pt.NombreCampo.StartsWith("entidades.direcciones1.") Then
                    If pol.entidades.direcciones1 Is Nothing Then
                        pol.entidades.direcciones1 = New direcciones
                    End If
                End If

                ' Only the tax id and the postal code are handled. Other fields pass with just the
                ' error cleared.
                Select Case pt.NombreCampo.ToLower

                    ' The typed value is normalised first, and then matched against existing
                    ' entities.
                    Case "entidades.cif"
                        If e.Value IsNot Nothing Then
                            Dim nif As String
                            ' The normalised value is compared with the CIF of the entity on the
                            ' policy. A match throws, and the Catch shows the message as the field
                            ' error.
                            nif = tsl5.Utilidades.CalculoLetraCif(e.Value)
                            If nif = pol.entidades.CIF Then Throw New Exception("El contrario no puede ser el mismo que el tomador")
                            ' An existing entity with this tax id replaces the one on the policy,
                            ' so no duplicate entity is created.
                            If bd.entidades.Any(Function(x) x.CIF = nif) Then
                                pol.entidades = bd.entidades.First(Function(x) x.CIF = nif)
                            End If
                            ' Setting DataContext to Nothing and back forces every binding to read
                            ' the possibly replaced entity again. The outer container is pointed
                            ' at the same policy.
                            DataContext = Nothing
                            DataContext = pol
                            ContenedorAplicacion.DataContext = pol
                            pol.entidades.CIF = nif
                        End If

                    ' Fills in the municipality from the postal code.
                    Case "entidades.direcciones1.codigopostal"
                        If e.Value IsNot Nothing Then
                            Dim codpos As String
                            codpos = e.Value.ToString
                            ' This is a query, not a list, so Count and First each run against the
                            ' database.
                            Dim munis = (From c In bd.codigospostales
                                        Where c.CodigoPostal = codpos
                                        Select c.municipios)
                            ' With no exact match, the code falls back to its first three
                            ' characters plus "00". For example, "28123" becomes "28100". That
                            ' fallback value is what gets stored in CodigoPostal.
                            If munis.Count = 0 Then
                                If codpos.Length > 2 Then
                                    ' A code of 2 characters or fewer is searched again as it
                                    ' stands.
                                    codpos = codpos.Substring(0, 3) & "00"
                                End If
                                munis = (From c In bd.codigospostales
                                                                Where c.CodigoPostal = codpos
                                                                Select c.municipios)
                            End If

                            ' If even the fallback finds nothing, the municipality keeps its
                            ' previous value.
                            If munis.Count > 0 Then
                                pol.entidades.direcciones1.CodigoMunicipio = munis.First.CodigoMunicipio
                            End If
                            pol.entidades.direcciones1.CodigoPostal = codpos
                            DataContext = Nothing
                            DataContext = pol
                            ContenedorAplicacion.DataContext = pol
                        End If

                End Select

            End If

        Catch ex As Exception
            ' Uses the same key that is removed at the start, so the next successful run clears
            ' this error.
            Dim campo As String = "validando-"
            If pt IsNot Nothing Then
                campo += pt.NombreCampo
            End If
            ErrorValidacion = New tsWPF.ErrorValidacion(campo, sender, ex.Message, ex, DevExpress.XtraEditors.DXErrorProvider.ErrorType.Critical)
            e.IsValid = False
        End Try

    End Sub

    ''' <summary>
    ''' A new row gets the database server's current time, not the local clock.
    ''' </summary>
    Private Sub tvGestiones_InitNewRow(sender As Object, e As InitNewRowEventArgs)

        gcGestiones.SetCellValue(e.RowHandle, "Fecha", bdGestionSeltefen.Utilidades.AhoraMysql(bd))

    End Sub

    Private Sub tvSiniestros_InitNewRow(sender As Object, e As InitNewRowEventArgs)

        gcSiniestros.SetCellValue(e.RowHandle, "Fecha", bdGestionSeltefen.Utilidades.AhoraMysql(bd))

    End Sub

    Private Sub tvModificaciones_InitNewRow(sender As Object, e As InitNewRowEventArgs)

        gcModificaciones.SetCellValue(e.RowHandle, "Fecha", bdGestionSeltefen.Utilidades.AhoraMysql(bd))

    End Sub

    ''' <summary>
    ''' Rows without a user are stamped with the current user when validated. A user already on the
    ''' row is kept.
    ''' </summary>
    Private Sub tvGestiones_ValidateRow(sender As Object, e As GridRowValidationEventArgs) Handles tvGestiones.ValidateRow

        Dim g As gestionespolizasagrario = gcGestiones.CurrentItem

        If Not g.idUsuario.HasValue Then
            g.idUsuario = bdGestionSeltefen.Utilidades.dsc.idUsuario
        End If

    End Sub


    ''' <summary>
    ''' The save has given a new policy its id. Storing it here makes the refresh take the load path
    ''' of EstableceDCPrincipal instead of creating another new policy.
    ''' </summary>
    Private Sub ucPolizaAgrario_DespuesGuardar(sender As Object, e As Bars.ItemClickEventArgs, OpcionGuardado As Integer) Handles Me.DespuesGuardar

        Dim pol As polizasagrario = DataContext

        _idPolizaAgrario = pol.idPolizaAgrario

        RefrescaUC(False, False)

    End Sub

    ''' <summary>
    ''' Works only on an existing policy. It compares the edited policy with the stored one to find
    ''' a change of agent. A refused change, or any exception, sets Cancelar and stops the save.
    ''' </summary>
    Private Sub ucPolizaAgrario_AntesGuardar(sender As Object, e As Bars.ItemClickEventArgs, ByRef Cancelar As Boolean, ByRef MensajesError As Hashtable, EliminacionManual As Integer) Handles Me.AntesGuardar

        Try

            If Estado = Comun.EstadosAplicacion.NormalSinAyuda Then

                Dim post As polizasagrario = DataContext
                ' A separate context reads the stored row, so poltemp holds the database values
                ' and not the unsaved edits tracked in bd.
                Using bdp As gestionseltefenEntities = gestionseltefenEntities.NuevoContexto(False, False, True, Nothing, True, Nothing)
                Dim poltemp = (From p In bdp.polizasagrario
                               Where p.idPolizaAgrario = post.idPolizaAgrario
                               Select p).First

                ' Nothing in this block runs unless the agent has changed.
                If post.idAgente <> poltemp.idAgente Then

                    If DXMessageBox.Show("Esta apunto de cambiar el Agente de esta póliza, esto conlleva cambio de reparto de comisiones, reclamación de comisiones al anterior Agente y generación de comisiones a liquidar al nuevo Agente ¿Desea realizar el cambio?", "Atención", MessageBoxButton.YesNo) = MessageBoxResult.Yes Then

                        Dim porcentajenue As Double
                        Dim porcentajeincentivoantiguo As Double
                        Dim comisionesAgente As Double
                        Dim incentivosAgente As Double
                        Dim comisionesAgenteNuevo As Double
                        Dim incentivosAgenteNuevo As Double

                        ' The commission percentage comes from the new agent's setup. The base
                        ' value is its general rate up to the issue limit. A commission row for
                        ' the stored company with branch code "AGRI" replaces it with that row's
                        ' rate up to the limit. Failing that, any "AGRI" row supplies its rate
                        ' above the limit.
                        porcentajenue = post.agentes.ComisionMenorIgualLimiteEmision

                        If post.agentes.comisionesagentes.Any(Function(x) x.companias.idCompania = poltemp.idCia And x.ramos.Codigo.Trim = "AGRI") Then
                            porcentajenue = post.agentes.comisionesagentes.First(Function(x) x.companias.idCompania = poltemp.idCia And x.ramos.Codigo.Trim = "AGRI").ComisionMenorIgualLimiteEmision
                        Else
                            If post.agentes.comisionesagentes.Any(Function(x) x.ramos.Codigo.Trim = "AGRI") Then
                                porcentajenue = post.agentes.comisionesagentes.First(Function(x) x.ramos.Codigo.Trim = "AGRI").ComisionMayorLimiteEmision
                            End If
                        End If

                        porcentajeincentivoantiguo = 0
                        ' The incentive percentage is the first of the new agent's incentives for
                        ' the stored company whose CNB window covers the stored policy date and
                        ' whose starting quantity is 0. If none matches, it stays 0.
                        If post.agentes.incentivos.Any(Function(x) x.idCompania = poltemp.idCia And poltemp.fechaPoliza >= x.fechaInicioCNB And (x.fechaFinCNB Is Nothing OrElse poltemp.fechaPoliza <= x.fechaFinCNB) And x.cantidadInicioCNB = 0) Then
                            porcentajeincentivoantiguo = post.agentes.incentivos.First(Function(x) x.idCompania = poltemp.idCia And poltemp.fechaPoliza >= x.fechaInicioCNB And (x.fechaFinCNB Is Nothing OrElse poltemp.fechaPoliza <= x.fechaFinCNB) And x.cantidadInicioCNB = 0).porcentaje
                        End If

                        ' Seltefen always gets the remainder, so rounding never changes the pool
                        ' total. Example: 60 + 40 = 100 at 30% gives the agent 30.00 and Seltefen
                        ' 70.00.
                        comisionesAgente = poltemp.previstasComisionAgente + poltemp.previstasComisionSeltefen
                        incentivosAgente = poltemp.previstasIncentivoAgente + poltemp.previstasIncentivoSeltefen
                        comisionesAgenteNuevo = Math.Round(comisionesAgente * porcentajenue / 100, 2, MidpointRounding.AwayFromZero)
                        ' The incentive comes from the net premium, not from the previous split.
                        ' Example: 1000 at 2% gives 20.00 to the agent, and Seltefen keeps the old
                        ' incentive total minus 20.00.
                        incentivosAgenteNuevo = Math.Round(Double.Parse(post.primaComercialNeta) * porcentajeincentivoantiguo / 100, 2, MidpointRounding.AwayFromZero)

                        ' Only the agent's share and the remainder field change. Their sum is the
                        ' same as before.
                        post.previstasComisionAgente = comisionesAgenteNuevo
                        post.previstasComisionSeltefen = comisionesAgente - comisionesAgenteNuevo
                        post.previstasIncentivoAgente = incentivosAgenteNuevo
                        post.previstasIncentivoSeltefen = incentivosAgente - incentivosAgenteNuevo

                        ' The collected amounts are rebuilt only when a commission history exists.
                        ' Otherwise the collected totals stay untouched.
                        If post.historicocomisiones.Count > 0 Then

                            Dim comisionAgenteNuevo As Double = 0
                            Dim comisionSeltefenNuevo As Double = 0
                            Dim incentivoAgenteNuevo As Double = 0
                            Dim incentivoSeltefenNuevo As Double = 0

                            ' ToList takes a snapshot of the previous agent's rows. The loop adds
                            ' rows to the same collection, and enumerating it directly while
                            ' adding would throw.
                            For Each hc As historicocomisiones In (From xx In post.historicocomisiones Where xx.idCodigoAgente = poltemp.idAgente).ToList

                                Dim nuevoHistorico As historicocomisiones
                                Dim totalComServicio As Double
                                Dim totalIncServicio As Double
                                Dim comisionnueva As Double
                                Dim incentivonuevo As Double

                                ' A settled row is reversed. The new row carries every amount
                                ' negated, with the same period, so the settled figures net to
                                ' zero for the previous agent.
                                If hc.fechaLiquidacion IsNot Nothing Then
                                    nuevoHistorico = New historicocomisiones
                                    nuevoHistorico.idCodigoAgente = poltemp.idAgente
                                    nuevoHistorico.idPolizaAgrario = hc.idPolizaAgrario
                                    nuevoHistorico.comisionAgente = hc.comisionAgente * -1
                                    nuevoHistorico.comisionSeltefen = hc.comisionSeltefen * -1
                                    nuevoHistorico.incentivoAgente = hc.incentivoAgente * -1
                                    nuevoHistorico.incentivoSeltefen = hc.incentivoSeltefen * -1
                                    nuevoHistorico.primaBaseDeCalculo = hc.primaBaseDeCalculo * -1
                                    nuevoHistorico.totalComisiones = hc.totalComisiones * -1
                                    ' A missing NIF or own-policyholder amount is reversed as 0.
                                    If hc.comisionesNIFNuevo IsNot Nothing Then
                                        nuevoHistorico.comisionesNIFNuevo = hc.comisionesNIFNuevo * -1
                                    Else
                                        nuevoHistorico.comisionesNIFNuevo = 0
                                    End If
                                    If hc.comisionesTomadorPropio IsNot Nothing Then
                                        nuevoHistorico.comisionesTomadorPropio = hc.comisionesTomadorPropio * -1
                                    Else
                                        nuevoHistorico.comisionesTomadorPropio = 0
                                    End If
                                    nuevoHistorico.Ano = hc.Ano
                                    nuevoHistorico.Mes = hc.Mes
                                    nuevoHistorico.dia = hc.dia
                                    nuevoHistorico.nombreFichero = "Cambio de Agente"
                                    nuevoHistorico.fechaIncorporacion = Now
                                    ' For previous agents with a code other than "1" or "2", the
                                    ' reversal is explicitly left unsettled.
                                    If poltemp.agentes.Codigo.Trim <> "1" And poltemp.agentes.Codigo.Trim <> "2" Then
                                        nuevoHistorico.fechaLiquidacion = Nothing
                                        nuevoHistorico.numeroLiquidacion = ""
                                    End If
                                    post.historicocomisiones.Add(nuevoHistorico)
                                End If

                                nuevoHistorico = New historicocomisiones
                                ' An unsettled row is rewritten in place (nuevoHistorico is hc itself).
                                ' A settled one gets a new row for the new agent, so the settled
                                ' history is kept.
                                If hc.fechaLiquidacion Is Nothing Then
                                    nuevoHistorico = hc
                                Else
                                    nuevoHistorico.nombreFichero = "Cambio de Agente"
                                    nuevoHistorico.fechaIncorporacion = Now
                                End If

                                ' Whether this is a new row or the rewritten one, it now belongs
                                ' to the new agent for the same policy.
                                nuevoHistorico.idCodigoAgente = post.idAgente
                                nuevoHistorico.idPolizaAgrario = hc.idPolizaAgrario
                                ' The totals are read from hc before the assignments below. When
                                ' nuevoHistorico is hc, reading them afterwards would pick up the new
                                ' split.
                                totalComServicio = hc.comisionAgente + hc.comisionSeltefen
                                totalIncServicio = hc.incentivoAgente + hc.incentivoSeltefen
                                ' Per row: commission 50 + 30 = 80 at 30% gives 24.00 to the agent
                                ' and 56.00 to Seltefen. The incentive is primaBaseDeCalculo times
                                ' the incentive percentage.
                                comisionnueva = Math.Round(totalComServicio * porcentajenue / 100, 2, MidpointRounding.AwayFromZero)
                                incentivonuevo = Math.Round(Double.Parse(hc.primaBaseDeCalculo) * porcentajeincentivoantiguo / 100, 2, MidpointRounding.AwayFromZero)

                                nuevoHistorico.comisionAgente = comisionnueva
                                nuevoHistorico.comisionSeltefen = totalComServicio - comisionnueva
                                nuevoHistorico.incentivoAgente = incentivonuevo
                                nuevoHistorico.incentivoSeltefen = totalIncServicio - incentivonuevo
                                nuevoHistorico.comisionesNIFNuevo = hc.comisionesNIFNuevo
                                nuevoHistorico.comisionesTomadorPropio = hc.comisionesTomadorPropio
                                nuevoHistorico.Ano = hc.Ano
                                nuevoHistorico.Mes = hc.Mes
                                nuevoHistorico.dia = hc.dia
                                nuevoHistorico.primaBaseDeCalculo = hc.primaBaseDeCalculo
                                nuevoHistorico.totalComisiones = hc.totalComisiones
                                ' The totals add up only the new agent's rows from this loop.
                                ' Reversal rows are not included. For example, one settled row of
                                ' 50 and 30 at 30% yields a reversal of -50 and -30, plus a new
                                ' row of 24.00 and 56.00. That leaves 24.00 and 56.00 as the
                                ' policy totals.
                                comisionAgenteNuevo += nuevoHistorico.comisionAgente
                                comisionSeltefenNuevo += nuevoHistorico.comisionSeltefen
                                incentivoAgenteNuevo += nuevoHistorico.incentivoAgente
                                incentivoSeltefenNuevo += nuevoHistorico.incentivoSeltefen

                                ' Every re-split row starts unsettled, even when it came from a
                                ' settled one.
                                nuevoHistorico.fechaLiquidacion = Nothing
                                nuevoHistorico.numeroLiquidacion = ""
                                post.historicocomisiones.Add(nuevoHistorico)

                            Next

                            ' The collected totals on the policy are replaced with the sums of the
                            ' re-split rows.
                            post.comisionesComisionAgente = comisionAgenteNuevo
                            post.comisionesComisionSeltefen = comisionSeltefenNuevo
                            post.comisionesIncentivoAgente = incentivoAgenteNuevo
                            post.comisionesIncentivoSeltefen = incentivoSeltefenNuevo

                        End If

                    Else
                        ' Answering No cancels the whole save, not only the agent change.
                        Cancelar = True
                    End If

                End If

                ' The boxes are recalculated on every save in this state, whether or not the agent
                ' changed.
                CalculaPorcentajesComisionesCobradas(post)
                CalculaPorcentajesComisionesPrevistas(post)
                End Using

            End If


        Catch ex As Exception
            ' The save is cancelled, the error is passed to the application handler, and the
            ' message is shown.
            Cancelar = True
            FuncionesDinamicas.ErrorNoControladoAp(Me, ex)
            DXMessageBox.Show(ex.Message, "Error")
        End Try


    End Sub


    ''' <summary>
    ''' Opens the attachment of the focused document row. This happens only when the file record has
    ''' both a name and content.
    ''' </summary>
    Private Sub VerDocumento(sender As Object, e As RoutedEventArgs)

        Try

            If gcDocumentos.CurrentItem IsNot Nothing Then
                Dim doc = DirectCast(gcDocumentos.CurrentItem, documentospolizasagrario)
                If doc IsNot Nothing AndAlso doc.ficheros IsNot Nothing AndAlso doc.ficheros.NombreFichero IsNot Nothing AndAlso doc.ficheros.Fichero IsNot Nothing Then
                    ' The bytes are written under their original name inside a directory from
                    ' ObtieneDirectorioAleatorio.
                    Dim NombreFichero = tsl5.Utilidades.ObtieneDirectorioAleatorio & "\" & doc.ficheros.NombreFichero
                    tsl5.Utilidades.ByteArrayAFichero(doc.ficheros.Fichero, NombreFichero, True)
                    ' Process.Start with a file path opens the file in the application the shell
                    ' associates with it.
                    Process.Start(NombreFichero)
                End If
            End If

        Catch ex As Exception
            DXMessageBox.Show(ex.Message, "Error al abrir fichero")

        End Try

    End Sub

    ''' <summary>
    ''' Attaches a chosen file to the focused document row, and adds a row if none is focused. The
    ''' dialog is modal, and nothing changes if it is cancelled.
    ''' </summary>
    Private Sub Examinar(sender As Object, e As RoutedEventArgs) Handles btFichero.DefaultButtonClick

        Try

            Dim pol As polizasagrario = DataContext

            Dim dialogo As New Microsoft.Win32.OpenFileDialog()
            Dim resultadoDialogo As Nullable(Of Boolean)
            Dim tipificacion As Integer

            resultadoDialogo = dialogo.ShowDialog()

            If resultadoDialogo.GetValueOrDefault() Then

                ' With no focused row, a new one is added. The code after this expects CurrentItem
                ' to point at that row.
                If gcDocumentos.CurrentItem Is Nothing Then
                    tvDocumentos.AddNewRow(False)
                End If

                Dim doc = DirectCast(gcDocumentos.CurrentItem, documentospolizasagrario)

                Dim fic As New IO.FileInfo(dialogo.FileName)

                ' The size is checked before the file is read. 52428800 bytes is 50 × 1024 × 1024,
                ' which matches the 50 MB in the message.
                If fic.Length > 52428800 Then
                    DXMessageBox.Show("El fichero no puede ser mayor de 50 Mb", "Atención")
                    Exit Sub
                End If

                Dim contenido = IO.File.ReadAllBytes(dialogo.FileName)

                ' The document type is looked up by its enumeration code. First throws if that
                ' code is missing, and the general Catch reports it.
                tipificacion = (From x In bd.enumeraciones Where x.Codigo = "TIPFIC.DOCPOL" Select x.idEnumeracion).First

                ' An existing file record is reused and overwritten. A new one is created only
                ' when the row has none.
                If doc.ficheros Is Nothing Then
                    Dim fichero As New ficheros
                    doc.ficheros = fichero
                End If

                ' Writes the name into the open cell editor so the grid shows it before the editor
                ' is posted.
                If tvDocumentos.ActiveEditor IsNot Nothing Then
                    tvDocumentos.ActiveEditor.EditValue = IO.Path.GetFileName(dialogo.FileName)
                End If

                doc.ficheros.NombreFichero = IO.Path.GetFileName(dialogo.FileName)
                doc.ficheros.Fichero = contenido
                ' Both dates come from the database server clock through bd.
                doc.ficheros.Fecha = tsl5.bbdd.AhoraMysql(bd)
                doc.ficheros.Descripcion = doc.Descripcion

                doc.ficheros.idTipo = tipificacion

                doc.Fecha = tsl5.bbdd.AhoraMysql(bd)

                Dim usu = (From x In bd.usuarios Where x.idUsuario = bdGestionSeltefen.Utilidades.dsc.idUsuario).First

                doc.idUsuarioAdjuntaFichero = CInt(bdGestionSeltefen.Utilidades.dsc.idUsuario)

                doc.usuarios = usu

                ' Posting before closing commits the editor's value to the row. RefreshRow then
                ' redraws it.
                tvDocumentos.PostEditor()
                tvDocumentos.CloseEditor()

                gcDocumentos.RefreshRow(tvDocumentos.FocusedRowHandle)

            End If

        Catch ex As IO.IOException
            ' Input and output failures only show the message. Other failures also go to the
            ' application error handler.
            DXMessageBox.Show(ex.Message, "Error al abrir fichero")
        Catch ex As Exception
            FuncionesDinamicas.ErrorNoControladoAp(Me, ex)
            DXMessageBox.Show(ex.Message, "Error")
        End Try

    End Sub

    ''' <summary>
    ''' Unlike the other grids, a new document row takes its date from the local clock.
    ''' </summary>
    Private Sub tvDocumentos_InitNewRow(sender As Object, e As InitNewRowEventArgs) Handles tvDocumentos.InitNewRow

        gcDocumentos.SetCellValue(e.RowHandle, "Fecha", Now)

    End Sub

    ''' <summary>
    ''' After confirmation, removes the stored file from the focused document row and keeps the row
    ''' itself.
    ''' </summary>
    Private Sub CancelarDocumento(sender As Object, e As RoutedEventArgs)

        Try

            If gcDocumentos.CurrentItem IsNot Nothing Then

                Dim doc = DirectCast(gcDocumentos.CurrentItem, documentospolizasagrario)

                If doc IsNot Nothing Then

                    If DXMessageBox.Show("¿Desea Eliminar el Documento Asociado?", "Atención", MessageBoxButton.YesNo) = MessageBoxResult.Yes Then

                        ' The file entity is marked for deletion in bd and the reference is
                        ' cleared. Both take effect in the database when the context is saved.
                        bd.ficheros.DeleteObject(doc.ficheros)
                        doc.ficheros = Nothing

                        ' Commits any pending cell edit, then redraws the focused row so the
                        ' missing file shows at once.
                        gcDocumentos.View.CommitEditing()
                        gcDocumentos.RefreshRow(gcDocumentos.View.FocusedRowHandle)

                    End If

                End If

            End If

        Catch ex As Exception

        End Try

    End Sub

End Class
