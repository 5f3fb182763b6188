' Recalculates agent commissions on receipts and applies the ones the user picks. ObtieneBD opens
' the database context kept in bd, which every other method then uses. ObtieneRecibosAsync reads
' the filter controls and runs ObtieneRecibos, either directly under a splash screen or on a
' worker task. ObtieneRecibos keeps the loaded receipts in rbos and the mismatches in
' lDiferencias, and the grid is bound to lDiferencias. On save, AntesGuardar cancels the normal
' save and writes each selected row, looking up its receipt in rbos, so the rows must come from
' the latest search.
Imports System.Data.Entity
Imports DevExpress.Xpf.Grid

Imports tsWPF
Imports bdGestionSeltefen
Imports DevExpress.Xpf.Core
Imports tsl5

Public Class ucRecalculaComisionAgentes
    Inherits tsUserControl
    ''' <summary>
    ''' Context created by ObtieneBD and shared by the search, the save and the grid links.
    ''' </summary>
    Private bd As gestionseltefenEntities

    Public Overloads Overrides ReadOnly Property idRegistroAplicacionActual As String
        Get
            Return "RecalculaComisionAgentes"
        End Get
    End Property  'El identificador del control
    Public Overloads Overrides ReadOnly Property DescripcionRegistro As String
        Get
            Return "Recibos" 'La descripción de la entidad
        End Get
    End Property  'La descripción de la entidad a utilizar cuando se crea algo de esta entidad
    Public Overloads Overrides ReadOnly Property NombreTablaBase As String
        Get
            Return "recibos"
        End Get
    End Property  'El nombre de la tabla que contiene los datos del formulario

    ''' <summary>
    ''' Left empty because the screen has no secondary data contexts to set.
    ''' </summary>
    Public Overrides Sub EstableceDataContextSecundarios(Optional Background As Boolean = False)
    End Sub 'Sirve para establecer los contextos de datos secundarios.

    Public Overrides Sub EstableceTitulo()
        docpanel.Caption = "Recálculo de comisiones de agentes"
    End Sub 'Establece el título

    ''' <summary>
    ''' Sets the start-date filter to today and builds the grid columns from the DiferenciaComision
    ''' properties. It also makes the grid the selection grid and turns on the select and save
    ''' buttons, so saving goes through AntesGuardar.
    ''' </summary>
    Public Overrides Sub Cargado()
        teFechaInicio.EditValue = Today
        Dim t As Type = GetType(DiferenciaComision)
        AgregaTodosCampos(gc, t, False, True)
        HabilitarRefresco = True
        Me.GridSeleccion = gc
        ContenedorAplicacion.btSeleccionar.IsChecked = True
        ContenedorAplicacion.btGuardar.IsVisible = True
    End Sub

    ''' <summary>
    ''' Always reloads the combo of agents with no FechaBaja. It reruns the receipt search only on a
    ''' background pass when the grid already has data, or when Refrescar is set. It always reports
    ''' NuevoRegistro, even after an error has been shown.
    ''' </summary>
    Public Overrides Function EstableceDCPrincipal(Optional Background As Boolean = False, Optional ByVal FuerzaNuevo As Boolean = False, Optional Refrescar As Boolean = False) As Comun.EstadosAplicacion
        Try
            cbAgente.ItemsSource = bd.agentes.Where(Function(x) x.FechaBaja.HasValue = False).OrderBy(Function(x) x.Nombre).ToList  'Lista de agentes activos
            If (Background AndAlso gc.ItemsSource IsNot Nothing) Or Refrescar Then
                ObtieneRecibosAsync(bd, Background)


            End If
        Catch ex As Exception
            If DXSplashScreen.IsActive Then DXSplashScreen.Close()
            DXMessageBox.Show(ex.Message, "Error")
        End Try

        Return Comun.EstadosAplicacion.NuevoRegistro

    End Function 'Sirve para establecer el DataContext

    ''' <summary>
    ''' Every other method reads bd, so they depend on this having run first to assign the new
    ''' context.
    ''' </summary>
    Public Overrides Function ObtieneBD() As Object
        bd = gestionseltefenEntities.NuevoContexto(False, False, True, Nothing, True, Nothing)
        Return bd
    End Function 'Retorna la base de datos (DataContext) de los datos a cargar

    ''' <summary>
    ''' Uses the permissions of "AP.CONTABILIDAD" for the current user, with deleting and creating
    ''' turned off, because this screen only edits existing receipts.
    ''' </summary>
    Public Overrides Function ObtienePermisos() As tsWPF.Permisos
        Dim p As tsWPF.Permisos = Utilidades.ObtienePermisos(bd, "AP.CONTABILIDAD", dsc.idUsuario)
        p.Eliminar = False
        p.Nuevos = False
        Return p
    End Function

    Public Sub New()
        ' Llamada necesaria para el diseñador.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

    End Sub

    'Enlaza los menús con los controles.
    Private Sub ap_Enlazar(Celda As EditGridCellData, Defecto As Boolean) Handles MyBase.Enlazar
        ' The current grid row supplies the ids that choose which screen to open for the clicked
        ' column.
        Dim dif As DiferenciaComision = CType(gc.CurrentItem, DiferenciaComision)
        Select Case Celda.Column.FieldName.ToLower
            Case "codigorecibo"
                Dim idRecibo As Integer = dif.idRecibo
                FuncionesDinamicas.AbrirAp(New ucRecibo(idRecibo, Nothing, Nothing), "")
            Case "numeropoliza"
                Dim idPoliza As Integer = dif.idPoliza
                FuncionesDinamicas.AbrirAp(New ucPolizaSG(idPoliza, Nothing, Nothing), "")
            Case "codigoagente"
                ' DiferenciaComision carries no agent id, so the agent is read from the receipt in
                ' the database; First throws if the receipt no longer exists.
                Dim idAgente As Nullable(Of Integer) = bd.recibos.First(Function(x) x.idRecibo = dif.idRecibo).idAgente
                FuncionesDinamicas.AbrirAp(New ucAgente(idAgente), "")
        End Select
    End Sub

    ''' <summary>
    ''' One grid row for a receipt whose stored agent commission differs from the recalculated one,
    ''' holding both the old and the new figures.
    ''' </summary>
    Public Class DiferenciaComision
        Public Property idRecibo As Integer
        Public Property idPoliza As Integer
        Public Property NumeroPoliza As String
        Public Property Compañía As String
        Public Property Ramo As String
        Public Property CodigoRecibo As String
        Public Property FechaEfecto As Date
        Public Property CodigoAgente As String
        Public Property NombreAgente As String
        Public Property TotalRecibo As String
        Public Property TotalComisionAnterior As Double
        Public Property TotalComision As Double
        Public Property PorcentajeComisionActual As Double
        Public Property ComisionActual As Double
        Public Property BaseComisionAgenteRecalculo As Double
        Public Property PorcentajeRecalculado As Double
        Public Property ComisionAgenteRecalculada As Double
        ''' <summary>
        ''' ComisionActual minus ComisionAgenteRecalculada, so a positive value means the stored
        ''' commission is higher than the recalculated one.
        ''' </summary>
        Public Property DiferenciaComision As Double
        Public Property LiquidadaAlAgente As Boolean
    End Class
    ''' <summary>
    ''' Result of the last search; it is replaced on every run and bound to the grid.
    ''' </summary>
    Private lDiferencias As List(Of DiferenciaComision)
    ''' <summary>
    ''' Receipts loaded by the last search and tracked by bd; AntesGuardar edits these same objects
    ''' before SaveChanges.
    ''' </summary>
    Private rbos As List(Of recibos)
    ''' <summary>
    ''' Builds lDiferencias from the receipts that match the filters. It always excludes receipts
    ''' with FechaBaja and those whose agent code is "1" or "2". Any error is rethrown with the same
    ''' message.
    ''' </summary>
    Public Sub ObtieneRecibos(FechaInicio As Nullable(Of Date), idAgente As Nullable(Of Integer), IncluiTodos As Boolean)
        Dim Recibos As IQueryable(Of recibos) = Nothing
        Try
            lDiferencias = New List(Of DiferenciaComision)
            ' Both rate tables are loaded fully into memory, so the lookups inside the loop do not
            ' query the database again.
            Dim comisionesagente As List(Of comisionesagentes) = bd.comisionesagentes.ToList

            Dim comisionescompania As List(Of comisionescompanias) = bd.comisionescompanias.ToList
            Dim query = bd.recibos.Include("polizassg.companias").Include("polizassg.ramos").Include("agentes")
            Recibos = query.Where(Function(x) x.agentes.Codigo <> "1" And x.agentes.Codigo <> "2" And x.FechaBaja.HasValue = False)
            If FechaInicio.HasValue Then Recibos = Recibos.Where(Function(x) x.FechaEfecto >= FechaInicio)
            ' Unless IncluiTodos is set, only receipts with no agent settlement link are listed.
            If Not IncluiTodos Then Recibos = Recibos.Where(Function(x) x.liquidacionesagenterecibos.Any = False)
            If idAgente.HasValue Then Recibos = Recibos.Where(Function(x) x.idAgente = idAgente)
            ' Ids of the three receipt types that use the emission rate when the total commission
            ' is rebuilt further down.
            Dim Tramitacion = bd.enumeraciones.First(Function(x) x.Codigo = "TRC.E").idEnumeracion
            Dim TramitacionNueva = bd.enumeraciones.First(Function(x) x.Codigo = "TRC.ES").idEnumeracion
            Dim TramitacionProspect = bd.enumeraciones.First(Function(x) x.Codigo = "TRC.EX").idEnumeracion

            rbos = Recibos.ToList
            Dim i As Integer = 0
            For Each rb As recibos In rbos
                If rb.NumeroRecibo = "088078151" Then
                    Debug.WriteLine("AQUI")
                End If
                i = i + 1

                Dim por1 As Nullable(Of Double) = rb.PorcentajeComisionAgente
                ' The agent rate is searched in three steps: agent with the same company and
                ' branch, then agent and branch with no company, then agent and company with no
                ' branch.
                Dim comagente As comisionesagentes = comisionesagente.FirstOrDefault(Function(x) x.idAgente = rb.idAgente AndAlso (x.idCompania.HasValue AndAlso x.idCompania = rb.polizassg.idCompania) AndAlso (x.idRamo.HasValue AndAlso x.idRamo = rb.polizassg.idRamo))
                Dim nuevaComPorc As Double = 0
                If comagente Is Nothing Then
                    comagente = comisionesagente.FirstOrDefault(Function(x) x.idAgente = rb.idAgente AndAlso x.idCompania Is Nothing AndAlso (x.idRamo.HasValue AndAlso x.idRamo = rb.polizassg.idRamo))
                    If comagente Is Nothing Then
                        comagente = comisionesagente.FirstOrDefault(Function(x) x.idAgente = rb.idAgente AndAlso x.idRamo Is Nothing AndAlso (x.idCompania.HasValue AndAlso x.idCompania = rb.polizassg.idCompania))
                    End If
                End If
                ' A premium up to and including the limit takes the lower-or-equal rate, and a
                ' higher premium takes the other rate. For example, with a limit of 600, a premium
                ' of 600 uses ComisionMenorIgualLimiteEmision. With no matching row, the agent's
                ' own general limit and rates are used.
                If Not comagente Is Nothing Then
                    If rb.PrimaNeta.Value <= comagente.Limite.Value Then
                        nuevaComPorc = comagente.ComisionMenorIgualLimiteEmision
                    Else
                        nuevaComPorc = comagente.ComisionMayorLimiteEmision
                    End If
                Else
                    If rb.PrimaNeta.Value <= rb.agentes.LimiteCondicionesGenerales.Value Then
                        nuevaComPorc = rb.agentes.ComisionMenorIgualLimiteEmision
                    Else
                        nuevaComPorc = rb.agentes.ComisionMayorLimiteEmision
                    End If
                End If
                ' t1 keeps the stored total for TotalComisionAnterior, while tc may be rebuilt
                ' below.
                Dim t1 As Nullable(Of Double) = rb.TotalComision
                Dim tc As Nullable(Of Double) = rb.TotalComision
                Dim bc As Nullable(Of Double) = rb.BaseComisionAgente
                ' A stored total commission of zero is rebuilt from the company rates. The company
                ' and branch row whose campaign window covers FechaEfecto is tried first, then the
                ' company row with no branch. If neither exists, both rates stay 0 and tc becomes
                ' 0.
                If tc = 0 Then
                    Dim por2 As Double = 0
                    Dim por3 As Double = 0
                    Dim comcia As comisionescompanias = comisionescompania.FirstOrDefault(Function(x) x.idCompania = rb.polizassg.idCompania AndAlso x.idRamo = rb.polizassg.idRamo AndAlso (x.FechaInicioCampana Is Nothing OrElse x.FechaInicioCampana <= rb.FechaEfecto) AndAlso (x.FechaFinCampana Is Nothing OrElse x.FechaFinCampana >= rb.FechaEfecto))
                    If Not comcia Is Nothing Then
                        por2 = comcia.PorcentajeComisionEmision
                        por3 = comcia.PorcentajeComisionCartera
                    Else
                        comcia = comisionescompania.FirstOrDefault(Function(x) x.idCompania = rb.polizassg.idCompania AndAlso x.idRamo Is Nothing AndAlso (x.FechaInicioCampana Is Nothing OrElse x.FechaInicioCampana <= rb.FechaEfecto) AndAlso (x.FechaFinCampana Is Nothing OrElse x.FechaFinCampana >= rb.FechaEfecto))
                        If Not comcia Is Nothing Then
                            por2 = comcia.PorcentajeComisionEmision
                            por3 = comcia.PorcentajeComisionCartera
                        End If
                    End If
                    ' The three types above use the emission rate and any other type uses the
                    ' portfolio rate. For example, a premium of 1000 at 10 gives tc = 100.00,
                    ' rounded to 2 decimals with ties away from zero.
                    If rb.idTipo = Tramitacion Or rb.idTipo = TramitacionNueva Or rb.idTipo = TramitacionProspect Then
                        tc = Math.Round(rb.PrimaNeta.Value * por2 / 100, 2, MidpointRounding.AwayFromZero)
                    Else
                        tc = Math.Round(rb.PrimaNeta.Value * por3 / 100, 2, MidpointRounding.AwayFromZero)
                    End If
                End If
                ' A base of zero falls back to the total commission.
                If bc = 0 Then bc = tc
                ' A negative total is used as the base unchanged. Otherwise the base is capped at
                ' the total: a base of 120 and a total of 100 give 100.
                Dim basecomaux As Double = If(tc.Value < 0, tc.Value, Math.Min(bc.Value, tc.Value))
                ' For example, a base of 100 at a new rate of 20 gives 20.00. If the stored
                ' commission is 15, the row is listed with a difference of -5.
                Dim Comisionlinea As Double = Math.Round(basecomaux * nuevaComPorc / 100, 2, MidpointRounding.AwayFromZero)
                ' Only receipts whose recalculated commission differs from the stored one become
                ' grid rows.
                If Comisionlinea <> rb.ComisionAgente.Value Then
                    Dim dc As New DiferenciaComision
                    dc.BaseComisionAgenteRecalculo = basecomaux
                    dc.TotalComisionAnterior = t1.Value
                    dc.idRecibo = rb.idRecibo
                    dc.idPoliza = rb.idPoliza
                    dc.NumeroPoliza = rb.polizassg.NumeroPolizaSuplemento
                    dc.Compañía = rb.polizassg.companias.Nombre
                    dc.Ramo = rb.polizassg.ramos.Descripcion
                    dc.CodigoRecibo = rb.CodigoRecibo
                    dc.FechaEfecto = rb.FechaEfecto
                    dc.CodigoAgente = rb.agentes.Codigo
                    dc.NombreAgente = rb.agentes.Nombre
                    dc.TotalComision = tc.Value
                    dc.TotalRecibo = CStr(rb.TotalRecibo.Value)
                    dc.PorcentajeComisionActual = por1.Value
                    dc.ComisionActual = rb.ComisionAgente.Value
                    dc.PorcentajeRecalculado = nuevaComPorc
                    dc.ComisionAgenteRecalculada = Comisionlinea
                    ' This reads the settlement links of the receipt, which decide in AntesGuardar
                    ' whether the receipt is updated or an adjustment is recorded.
                    dc.LiquidadaAlAgente = rb.liquidacionesagenterecibos.Any
                    dc.DiferenciaComision = dc.ComisionActual - Comisionlinea
                    lDiferencias.Add(dc)
                End If
            Next

        Catch ex As Exception
            Throw New Exception(ex.Message, ex)
        End Try
    End Sub


    ''' <summary>
    ''' The search button runs in the foreground, with the splash screen shown.
    ''' </summary>
    Private Sub BtBuscar_Click(sender As Object, e As RoutedEventArgs)
        ObtieneRecibosAsync(bd, False)

    End Sub

    ' Controlar antes y después de guardar del modo habitual
    Private Sub ucRecalculaComisionAgentes_AntesGuardar(sender As Object, e As DevExpress.Xpf.Bars.ItemClickEventArgs, ByRef Cancelar As Boolean, ByRef MensajesError As Hashtable, EliminacionManual As Integer) Handles MyBase.AntesGuardar

        Try
            ' Cancelar is set first, so the framework's own save never runs and the changes are
            ' written here instead.
            Cancelar = True
            If gc.ItemsSource Is Nothing Then
                DevExpress.Xpf.Core.DXMessageBox.Show("No se ha seleccionado ningún recibo", "Atención")
                Return
            End If
            Dim diferenciasSeleccionadas As List(Of DiferenciaComision) = gc.ElementosSeleccionados.Cast(Of DiferenciaComision).ToList
            If diferenciasSeleccionadas.Count = 0 Then
                DevExpress.Xpf.Core.DXMessageBox.Show("No se ha seleccionado ningún recibo", "Atención")
                Return
            End If

            ' The CONT.NUMGEN counter is incremented and saved before the receipts. Its new value
            ' is used after the loop to stamp the rows of registrosactualizados.
            Dim NumGen As enumeraciones = bd.enumeraciones.First(Function(x) x.Codigo = "CONT.NUMGEN")
            NumGen.ValorNumerico1 += 1
            bd.SaveChanges()
            For Each dc In diferenciasSeleccionadas
                ' Finds the tracked receipt from the last search; First throws if the row did not
                ' come from that search.
                Dim rb = rbos.First(Function(x) x.idRecibo = dc.idRecibo)
                ' A receipt already in an agent settlement keeps its figures, and the difference
                ' is recorded as a type 3 adjustment instead. A receipt with no settlement has its
                ' commission fields overwritten with the recalculated values.
                If rb.liquidacionesagenterecibos.Any Then
                    ' Reuses the first type 3 record of this receipt not yet linked to a settlement,
                    ' otherwise adds a new one.
                    Dim registro As regularizacionespagosagentes = bd.regularizacionespagosagentes.FirstOrDefault(Function(x) x.Tipo = 3 AndAlso x.idLiquidacionAgente.HasValue = False AndAlso x.idRecibo = dc.idRecibo)
                    If registro Is Nothing Then
                        registro = New regularizacionespagosagentes
                        bd.regularizacionespagosagentes.AddObject(registro)
                    End If
                    With registro
                        .idRecibo = rb.idRecibo
                        .Importe = dc.DiferenciaComision
                        .idLiquidacionARRelacionada = Nothing
                        .Tipo = 3
                        .Concepto = "RECIBO " + rb.CodigoRecibo + " RECÁLCULO COMISIÓN" 'Concepto o glosa de Regularización o devolución. No es obligatorio.
                        .FechaCreacion = AhoraMysql(bd)
                        .idAgente = rb.idAgente
                    End With
                Else
                    rb.BaseComisionAgente = dc.BaseComisionAgenteRecalculo
                    rb.ComisionAgente = dc.ComisionAgenteRecalculada
                    rb.PorcentajeComisionAgente = dc.PorcentajeRecalculado
                    rb.TotalComision = dc.TotalComision
                End If
            Next
            bd.SaveChanges()
            ' After the save, rows of registrosactualizados that have no FechaCreacion and carry
            ' this generation number get the server's current time.
            bd.ExecuteStoreCommand("UPDATE registrosactualizados  SET FechaCreacion=Now() where FechaCreacion Is null and NumeroGeneracion={0};", NumGen.ValorNumerico1)
            ' The search is rerun, so saved receipts that now match drop out of the grid.
            ObtieneRecibosAsync(bd, False)
        Catch ex As Exception
            If DXSplashScreen.IsActive Then DXSplashScreen.Close()
            ErrorNoControladoAp(Me, ex)
            DevExpress.Xpf.Core.DXMessageBox.Show(ex.Message, "Error")
        End Try
    End Sub

    ''' <summary>
    ''' Reads the filters on the UI thread before any work starts, because ObtieneRecibos may run on
    ''' a worker task. In background mode the whole container is disabled while the task runs. The
    ''' grid and the DataContext are bound to lDiferencias only after the search finishes.
    ''' </summary>
    Public Async Sub ObtieneRecibosAsync(bd As gestionseltefenEntities, Background As Boolean)
        Dim FechaInicio As Nullable(Of Date) = Nothing
        Dim idAgente As Nullable(Of Integer) = Nothing
        Dim IncluiTodos As Nullable(Of Boolean)
        Try
            If teFechaInicio.EditValue IsNot Nothing Then FechaInicio = teFechaInicio.EditValue
            IncluiTodos = cbIncluirTodos.IsChecked
            If cbAgente.EditValue IsNot Nothing Then idAgente = cbAgente.EditValue
            If Background Then
                ContenedorAplicacion.IsEnabled = False
                Await Task.Run(Sub() ObtieneRecibos(FechaInicio, idAgente, IncluiTodos))

            Else
                If Not DXSplashScreen.IsActive Then DXSplashScreen.Show(Of SplashScreenJalberen)()
                DXSplashScreen.SetState("Buscando Recibos ...")
                ObtieneRecibos(FechaInicio, idAgente, IncluiTodos)
            End If
            gc.ItemsSource = lDiferencias
            DataContext = lDiferencias
        Catch ex As Exception
            If DXSplashScreen.IsActive Then DXSplashScreen.Close()
            DXMessageBox.Show(ex.Message, "Error")
        Finally
            ' Always re-enables the container and closes the splash screen, including after an
            ' error.
            ContenedorAplicacion.IsEnabled = True
            If DXSplashScreen.IsActive Then DXSplashScreen.Close()
        End Try
    End Sub
End Class
