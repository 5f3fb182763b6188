' Backs the screen for one accounting exercise: it creates or loads the exercise, lists its
' entries, and lists its accounts at a chosen account-number length. After a save it can copy the
' previous exercise's chart of accounts. It also runs three actions, picked by id in
' ap_EjecutarAccion: generate the closing and next-year opening entries, renumber the official
' entry numbers, and fill a spreadsheet report. The field bd is the shared data context. Several
' actions replace it with a fresh one, so later calls work on whichever context was created last.
' The field ra holds the exercise bound to the screen.
Imports System.Windows
Imports DevExpress.Xpf.Bars
Imports DevExpress.Mvvm.Native
Imports System.Windows.Markup

Public Class ucEjercicioContable
    Inherits tsWPF.tsUserControl

    Dim DirPrincipal As bdGestionSeltefen.direcciones
    ''' <summary>
    ''' Data context shared by every method. ObtieneBD creates it, and ReenumeraAsientosOficiales,
    ''' GeneraAsientoRegularizacionYApertura and GeneraInformeContable each replace it with a new
    ''' one.
    ''' </summary>
    Dim bd As bdGestionSeltefen.gestionseltefenEntities
    ''' <summary>
    ''' Exercise id to load. Nothing means the screen builds a new exercise. ap_DespuesGuardar sets
    ''' it after the first save so later refreshes edit the saved row.
    ''' </summary>
    Friend _idEjercicio As Integer?

    ''' <summary>
    ''' Exercise currently bound as DataContext. The actions read its idEjercicio and reload it in
    ''' their own context instead of using this instance.
    ''' </summary>
    Dim ra As bdGestionSeltefen.ejercicioscontables

    Public Overrides Sub Cargado()
        ' Tells the base control which search control lists exercises of this kind.
        Tipo_ucControlBusqueda = GetType(ucEjerciciosContables)
    End Sub
    Public Overrides Function EstableceDCPrincipal(Optional Background As Boolean = False, Optional FuerzaNuevo As Boolean = False, Optional Refrescar As Boolean = False) As tsWPF.Comun.EstadosAplicacion
        Try
            ' FuerzaNuevo or a missing id both lead to a new unsaved exercise. Otherwise the
            ' stored id is loaded and the screen enters edit mode.
            If FuerzaNuevo Or Not _idEjercicio.HasValue Then
                ra = New bdGestionSeltefen.ejercicioscontables
                ra.FechaApertura = Now.Date
                Dim a As Integer = Now.Year
                ' The default exercise is the calendar year after the current one unless the
                ' screen is opened in January. Opened in January of year Y, it describes and spans
                ' Y. Opened in any later month of Y, it describes and spans Y+1, running from 1
                ' January to 31 December of that year.
                If Now.Month > 1 Then a = a + 1
                ra.Descripcion = a.ToString
                ra.FechaInicio = New Date(a, 1, 1)
                ra.FechaFin = New Date(a, 12, 31)

                ' Takes the first company with no FechaBaja. If every company has one, First
                ' throws and the catch below returns Desconocido.
                ra.idEmpresa = bd.empresascontables.First(Function(x) x.FechaBaja.HasValue = False).idEmpresaContable
                Me.DataContext = ra

                _idEjercicio = Nothing

                tsWPF.tsUserControl.EstableceSoloLectura(cbEmpresa, False)

                EstableceDCPrincipal = tsWPF.Comun.EstadosAplicacion.Insertando
            Else
                Me.ra = bd.ejercicioscontables.First(Function(x) x.idEjercicio = _idEjercicio)
                EstableceDCPrincipal = tsWPF.Comun.EstadosAplicacion.Editando
                ' The company can only be changed while the exercise has no accounts and no
                ' entries. Once either exists, the combo becomes read-only.
                tsWPF.tsUserControl.EstableceSoloLectura(cbEmpresa, ra.cuentas.Count > 0 Or ra.asientos.Count > 0)
            End If
            Me.DataContext = ra
            gcAsientos.ItemsSource = ra.asientos

            ' On the first call the level combo gets its items and a default length. When that
            ' value changes, cbNivel_EditValueChanged loads the accounts. Later calls already have
            ' items, so they load the accounts directly.
            If cbNivel.ItemsSource Is Nothing Then
                cbNivel.ItemsSource = bdGestionSeltefen.cuentas.ListadoGruposCuentas
                cbNivel.EditValue = bdGestionSeltefen.cuentas.LongitudCuentaFinal
            Else
                ObtieneCuentas(ra)
            End If
        Catch ex As Exception
            ' The splash may have been opened by ObtieneCuentas, so it is closed before the error
            ' is shown.
            If DevExpress.Xpf.Core.DXSplashScreen.IsActive Then DevExpress.Xpf.Core.DXSplashScreen.Close()
            FuncionesDinamicas.ErrorNoControladoAp(Me, ex)
            DevExpress.Xpf.Core.DXMessageBox.Show(ex.Message, "Error")
            Return tsWPF.Comun.EstadosAplicacion.Desconocido
        End Try
    End Function
    Public Overrides Function ObtieneBD() As Object
        bd = bdGestionSeltefen.gestionseltefenEntities.NuevoContexto
        Return bd
    End Function
    ''' <summary>
    ''' Table name the base control uses for this record type.
    ''' </summary>
    Public Overrides ReadOnly Property NombreTablaBase As String
        Get
            Return "ejercicioscontables"
        End Get
    End Property
    Public Overrides ReadOnly Property idRegistroAplicacionActual As String
        Get
            ' A new exercise may only pick companies without FechaBaja. An existing one loads
            ' every company, so a company that has since been dropped can still be shown. The
            ' returned key is "Entidad.Nuevo" or "Ejercicio." followed by the exercise
            ' description.
            If Estado = tsWPF.Comun.EstadosAplicacion.Insertando Then
                cbEmpresa.ItemsSource = bd.empresascontables.Where(Function(x) x.FechaBaja.HasValue = False)
                Return "Entidad.Nuevo"
            Else
                cbEmpresa.ItemsSource = bd.empresascontables.ToList
                Return "Ejercicio." & DirectCast(DataContext, bdGestionSeltefen.ejercicioscontables).Descripcion.ToString
            End If
        End Get
    End Property
    Public Overrides ReadOnly Property DescripcionRegistro As String
        Get
            Return "Ejercicio Contable"
        End Get
    End Property

    ''' <summary>
    ''' idEjercicio is only stored here. Loading happens later in EstableceDCPrincipal.
    ''' </summary>
    Sub New(Optional idEjercicio As Integer? = Nothing)
        InitializeComponent()
        _idEjercicio = idEjercicio
    End Sub
    Public Overrides Sub EstableceTitulo()
        ' Without a docking panel the control sits in its own window, which only ever shows the
        ' add-new title. Inside a panel, the caption and tag follow the current state.
        If docpanel Is Nothing Then
            Dim w As tsWPF.dxwGenerica = Window.GetWindow(Me)
            w.Title = "Agregar nuevo ejercicio"
        Else
            If Estado = tsWPF.Comun.EstadosAplicacion.Editando Then
                docpanel.Caption = "Ejercicio " & ra.Descripcion
                docpanel.Tag = "Ejercicio." & ra.Descripcion
            Else
                docpanel.Caption = "Ejercicio Nuevo"
                docpanel.Tag = "Ejercicio.Nuevo"
            End If
        End If
    End Sub
    Public Overrides Function ObtienePermisos() As tsWPF.Permisos
        ' Rights come from the "AP.CONTABILIDAD" entry for the current user. Deletion is always
        ' switched off afterwards, whatever that entry allows.
        ObtienePermisos = bdGestionSeltefen.Utilidades.ObtienePermisos(bd, "AP.CONTABILIDAD", bdGestionSeltefen.Utilidades.dsc.idUsuario)
        ObtienePermisos.Eliminar = False
    End Function

    Private Sub ap_ValidarControl(sender As Object, e As DevExpress.Xpf.Editors.ValidationEventArgs, ByRef ev As tsWPF.ErrorValidacion, ByRef ValorOriginalCambiado As Object) Handles Me.ValidarControl
        Dim ps As tsWPF.PropiedadesTS = sender.parent.propiedadests
        If Not ps Is Nothing Then
            Dim ejercicio As bdGestionSeltefen.ejercicioscontables = DataContext
        End If
    End Sub

    ''' <summary>
    ''' Loads the accounts of exercise ra at the number length chosen in cbNivel into gcCuentas,
    ''' with the splash shown while the query runs. For example, a length of 8 lists the accounts at
    ''' that length as Obtiene_vf_cuentas returns them.
    ''' </summary>
    Private Sub ObtieneCuentas(ra As bdGestionSeltefen.ejercicioscontables)
        Try
            If Not DevExpress.Xpf.Core.DXSplashScreen.IsActive Then DevExpress.Xpf.Core.DXSplashScreen.Show(Of tsWPF.SplashScreenJalberen)()
            DevExpress.Xpf.Core.DXSplashScreen.SetState("Obteniendo cuentas ...")

            Dim lon As Integer = cbNivel.EditValue
            Dim lc As List(Of bdGestionSeltefen.vf_cuentas) = bdGestionSeltefen.vf_cuentas.Obtiene_vf_cuentas(bd, ra.idEjercicio, lon)
            gcCuentas.ItemsSource = lc
            If DevExpress.Xpf.Core.DXSplashScreen.IsActive Then DevExpress.Xpf.Core.DXSplashScreen.Close()
        Catch ex As Exception
            If DevExpress.Xpf.Core.DXSplashScreen.IsActive Then DevExpress.Xpf.Core.DXSplashScreen.Close()
            FuncionesDinamicas.ErrorNoControladoAp(Me, ex)
            DevExpress.Xpf.Core.DXMessageBox.Show(ex.Message, "Error")
        End Try
    End Sub

    ''' <summary>
    ''' Each change of level reloads the account grid for the current exercise.
    ''' </summary>
    Private Sub cbNivel_EditValueChanged(sender As Object, e As DevExpress.Xpf.Editors.EditValueChangedEventArgs) Handles cbNivel.EditValueChanged
        ObtieneCuentas(ra)
    End Sub

    Private Sub HlAsientoRegularizacion_Click(sender As Object, e As Windows.RoutedEventArgs)
        ' Opens the journal on the exercise's closing entry. AsientoRegularizacion must exist, or
        ' reading its id fails.
        Dim idAsiento As Integer = DirectCast(DataContext, bdGestionSeltefen.ejercicioscontables).AsientoRegularizacion.idAsiento
        FuncionesDinamicas.AbrirAp(New ucDiario(idAsiento), "")
    End Sub

    ''' <summary>
    ''' Fills the action combo of the host container. The ids 1 to 3 must match the Select Case in
    ''' ap_EjecutarAccion. The first action is preselected.
    ''' </summary>
    Public Overrides Sub EstableceDataContextSecundarios(Optional Background As Boolean = False)
        Dim ls As New List(Of tsWPF.Accion)

        ls.Add(New tsWPF.Accion With {.idAccion = 1, .Descripcion = "GENERA ASIENTO DE REGULARIZACIÓN Y DE APERTURA"})
        ls.Add(New tsWPF.Accion With {.idAccion = 2, .Descripcion = "REENUMERA Nº ASIENTO OFICIAL"})
        ls.Add(New tsWPF.Accion With {.idAccion = 3, .Descripcion = "GENERA BALANCE DE SITUACION"})

        ContenedorAplicacion.cbAcciones.ItemsSource = ls
        If ls.Count > 0 Then ContenedorAplicacion.beAcciones.EditValue = ls.First.idAccion
    End Sub

    Private Sub HlAsientoApertura_Click(sender As Object, e As Windows.RoutedEventArgs)
        ' Opens the journal on the exercise's opening entry, read from AsientoApertura.
        Dim idAsiento As Integer = DirectCast(DataContext, bdGestionSeltefen.ejercicioscontables).AsientoApertura.idAsiento
        FuncionesDinamicas.AbrirAp(New ucDiario(idAsiento), "")
    End Sub

    ''' <summary>
    ''' Field names are compared in lower case. An id cell opens the entry or account of the current
    ''' row in the grid it belongs to.
    ''' </summary>
    Private Sub ap_Enlazar(Celda As DevExpress.Xpf.Grid.EditGridCellData, Defecto As Boolean) Handles Me.Enlazar
        Select Case Celda.Column.FieldName.ToLower
            Case "idasiento"
                Dim idAsiento As Integer = gcAsientos.CurrentItem.idAsiento
                FuncionesDinamicas.AbrirAp(New ucDiario(idAsiento), "")
            Case "idcuenta"
                Dim idCuenta As Integer = gcCuentas.CurrentItem.idCuenta
                FuncionesDinamicas.AbrirAp(New ucCuenta(idCuenta), "")
        End Select
    End Sub

    Private Sub ap_DespuesGuardar(sender As Object, e As ItemClickEventArgs, OpcionGuardado As Integer) Handles Me.DespuesGuardar
        Dim fct As bdGestionSeltefen.ejercicioscontables = ra
        ' Keeps the saved id so the next refresh loads this exercise in edit mode instead of
        ' building a new one.
        _idEjercicio = fct.idEjercicio
        ' The copy is offered only for an exercise without a closing date whose FechaApertura
        ' falls in the current year. The user must answer Yes before anything is copied, and the
        ' screen is refreshed afterwards.
        If Not fct.FechaCierre.HasValue AndAlso fct.FechaApertura.Year = Now.Year Then
            Dim pEjercicioAnt As bdGestionSeltefen.ejercicioscontables = bd.ejercicioscontables.OrderByDescending(Function(x) x.FechaInicio).FirstOrDefault(Function(x) x.FechaInicio < fct.FechaInicio)
            If DevExpress.Xpf.Core.DXMessageBox.Show("¿Desea copiar las cuentas del Ejercicio Anterior?", "Atención", MessageBoxButton.YesNo) = MessageBoxResult.Yes Then
                CopiaCuentas(fct)
                RefrescaUC(True)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Copies the chart of accounts from the exercise with the latest FechaInicio before the new
    ''' one. With no such exercise, it does nothing and shows no message. Accounts are added by
    ''' number length in the order 1, 2, 3, 4 and 8. Numbers of other lengths are not copied.
    ''' Numbers the new exercise already has are skipped. Everything is saved once at the end, and
    ''' the count of added accounts is reported.
    ''' </summary>
    Friend Sub CopiaCuentas(ByVal NuevoEjercicio As bdGestionSeltefen.ejercicioscontables)
        Try
            Dim pEjercicioAnt As bdGestionSeltefen.ejercicioscontables = bd.ejercicioscontables.OrderByDescending(Function(x) x.FechaInicio).FirstOrDefault(Function(x) x.FechaInicio < NuevoEjercicio.FechaInicio)
            If Not pEjercicioAnt Is Nothing Then
                If Not DevExpress.Xpf.Core.DXSplashScreen.IsActive Then DevExpress.Xpf.Core.DXSplashScreen.Show(Of tsWPF.SplashScreenJalberen)()
                DevExpress.Xpf.Core.DXSplashScreen.SetState($"Copiando Cuentas del Ejercicio {pEjercicioAnt.Descripcion} ...")

                Dim lcA As List(Of bdGestionSeltefen.cuentas) = pEjercicioAnt.cuentas.Where(Function(x) x.NumeroCuenta.Length = 1).ToList
                Dim lcB As List(Of bdGestionSeltefen.cuentas) = pEjercicioAnt.cuentas.Where(Function(x) x.NumeroCuenta.Length = 2).ToList
                Dim lcC As List(Of bdGestionSeltefen.cuentas) = pEjercicioAnt.cuentas.Where(Function(x) x.NumeroCuenta.Length = 3).ToList
                Dim lcD As List(Of bdGestionSeltefen.cuentas) = pEjercicioAnt.cuentas.Where(Function(x) x.NumeroCuenta.Length = 4).ToList
                Dim lcE As List(Of bdGestionSeltefen.cuentas) = pEjercicioAnt.cuentas.Where(Function(x) x.NumeroCuenta.Length = 8).ToList

                ' Each CopiaCuenta call returns 1 for an added account and 0 for a skipped one.
                ' The sum is the number shown to the user.
                Dim a As Integer = 0
                For Each CtaA In lcA
                    a += CopiaCuenta(bd, NuevoEjercicio, CtaA)
                Next
                For Each CtaA In lcB
                    a += CopiaCuenta(bd, NuevoEjercicio, CtaA)
                Next
                For Each CtaA In lcC
                    a += CopiaCuenta(bd, NuevoEjercicio, CtaA)
                Next
                For Each CtaA In lcD
                    a += CopiaCuenta(bd, NuevoEjercicio, CtaA)
                Next
                For Each CtaA In lcE
                    a += CopiaCuenta(bd, NuevoEjercicio, CtaA)
                Next

                bd.GuardarCambios()
                DevExpress.Xpf.Core.DXSplashScreen.Close()
                DevExpress.Xpf.Core.DXMessageBox.Show($"Se han copiado {a.ToString}", "Información")
            End If
        Catch ex As Exception
            FuncionesDinamicas.ErrorNoControladoAp(Me, ex)
            If DevExpress.Xpf.Core.DXSplashScreen.IsActive Then DevExpress.Xpf.Core.DXSplashScreen.Close()
            DevExpress.Xpf.Core.DXMessageBox.Show(ex.Message, "Error")
        Finally
            ' Closes the splash even on the path where no previous exercise was found.
            If DevExpress.Xpf.Core.DXSplashScreen.IsActive Then DevExpress.Xpf.Core.DXSplashScreen.Close()
        End Try
    End Sub
    ''' <summary>
    ''' Adds to bdtmp a new account for NuevoEjercicio, copying the number, denomination,
    ''' final-account flag, other descriptive fields and the twelve monthly budgets from
    ''' CtaAnterior. It does not save; the caller does. The duplicate check looks only at
    ''' NuevoEjercicio.cuentas by NumeroCuenta. It returns 1 and hands the new account back through
    ''' CuentaNueva, or returns 0 and sets CuentaNueva to Nothing when the number already exists.
    ''' </summary>
    Friend Function CopiaCuenta(bdtmp As bdGestionSeltefen.gestionseltefenEntities, NuevoEjercicio As bdGestionSeltefen.ejercicioscontables, CtaAnterior As bdGestionSeltefen.cuentas, Optional ByRef CuentaNueva As bdGestionSeltefen.cuentas = Nothing) As Integer
        If Not NuevoEjercicio.cuentas.Any(Function(X) X.NumeroCuenta = CtaAnterior.NumeroCuenta) Then
            Dim nc As New bdGestionSeltefen.cuentas
            nc.Denominacion = CtaAnterior.Denominacion
            nc.EsCuentaFinal = CtaAnterior.EsCuentaFinal
            nc.Mote = CtaAnterior.Mote
            nc.Observaciones = CtaAnterior.Observaciones
            nc.NumeroCuenta = CtaAnterior.NumeroCuenta
            ' The new account points at the new exercise by id, so NuevoEjercicio must already
            ' carry its id, as it does after a save.
            nc.idEjercicio = NuevoEjercicio.idEjercicio
            nc.idEmpresaAmortizacion = CtaAnterior.idEmpresaAmortizacion

            nc.PresupuestoEnero = CtaAnterior.PresupuestoEnero
            nc.PresupuestoFebrero = CtaAnterior.PresupuestoFebrero
            nc.PresupuestoMarzo = CtaAnterior.PresupuestoMarzo
            nc.PresupuestoAbril = CtaAnterior.PresupuestoAbril
            nc.PresupuestoMayo = CtaAnterior.PresupuestoMayo
            nc.PresupuestoJunio = CtaAnterior.PresupuestoJunio
            nc.PresupuestoJulio = CtaAnterior.PresupuestoJulio
            nc.PresupuestoAgosto = CtaAnterior.PresupuestoAgosto
            nc.PresupuestoSeptiembre = CtaAnterior.PresupuestoSeptiembre
            nc.PresupuestoOctubre = CtaAnterior.PresupuestoOctubre
            nc.PresupuestoNoviembre = CtaAnterior.PresupuestoNoviembre
            nc.PresupuestoDiciembre = CtaAnterior.PresupuestoDiciembre

            bdtmp.AddTocuentas(nc)
            CuentaNueva = nc
            Return 1
        Else
            CuentaNueva = Nothing
            Return 0
        End If
    End Function
    ''' <summary>
    ''' Renumbers the official entry numbers of the exercise shown. A new, unsaved exercise is
    ''' refused. Works on a fresh context so the raw UPDATE below and the entities read afterwards
    ''' agree.
    ''' </summary>
    Friend Sub ReenumeraAsientosOficiales()
        Try
            If Estado = tsWPF.Comun.EstadosAplicacion.Insertando Then
                DevExpress.Xpf.Core.DXMessageBox.Show("No se puede realizar esta operación en ejercicios nuevos", "Atención")
                Exit Sub
            End If

            bd = bdGestionSeltefen.gestionseltefenEntities.NuevoContexto
            Dim efct As bdGestionSeltefen.ejercicioscontables = bd.ejercicioscontables.FirstOrDefault(Function(x) x.idEjercicio = ra.idEjercicio)
            ' Every entry of the year loses its number first, before any entry is read: an entry read
            ' earlier would keep its old number in memory and, given the same number back, would not be
            ' saved. Only types 0, 1 and 2 get a number back, so entries of any other type stay without one.
            bd.ExecuteStoreCommand("UPDATE ASIENTOS SET NumeroAsiento=null where idEjercicio={0};", efct.idEjercicio)
            ' Opening and closing entries are looked up separately from the normal ones so they
            ' can be placed first and last in the numbering.
            Dim afcta As bdGestionSeltefen.asientos = bd.asientos.FirstOrDefault(Function(x) x.idEjercicio = efct.idEjercicio And x.Tipo = bdGestionSeltefen.tiposasientos.Apertura)
            Dim afctc As bdGestionSeltefen.asientos = bd.asientos.FirstOrDefault(Function(x) x.idEjercicio = efct.idEjercicio And x.Tipo = bdGestionSeltefen.tiposasientos.Cierre)

            ' Normal entries are numbered by date, and by id when dates are equal, so entries of
            ' the same day keep their creation order.
            Dim la As List(Of bdGestionSeltefen.asientos) = bd.asientos.Where(Function(x) x.idEjercicio = efct.idEjercicio And x.Tipo = bdGestionSeltefen.tiposasientos.Normal).OrderBy(Function(x) x.Fecha).ThenBy(Function(x) x.idAsiento).ToList
            ' Numbers run on without gaps across the three groups. With an opening entry, three
            ' normal entries and a closing entry, the opening gets 1, the normal entries get 2 to
            ' 4 and the closing gets 5. With no opening entry, the first normal entry gets 1.
            Dim nA As Integer = 0
            If Not afcta Is Nothing Then
                nA = nA + 1
                afcta.NumeroAsiento = nA
            End If
            For Each pa In la
                nA = nA + 1
                pa.NumeroAsiento = nA
            Next
            If Not afctc Is Nothing Then
                nA = nA + 1
                afctc.NumeroAsiento = nA
            End If

            bd.GuardarCambios()
        Catch ex As Exception
            FuncionesDinamicas.ErrorNoControladoAp(Me, ex)
            DevExpress.Xpf.Core.DXMessageBox.Show(ex.Message, "Error")
        End Try
    End Sub
    ''' <summary>
    ''' Builds the closing entry of the exercise shown and the opening entry of the next exercise.
    ''' The next exercise is the one with the earliest FechaInicio after this one's, and it must
    ''' already exist. Neither exercise may have a FechaCierre. When either entry already exists,
    ''' the user must agree to delete and rebuild both; answering No ends the method without
    ''' changes.
    ''' </summary>
    Friend Sub GeneraAsientoRegularizacionYApertura()
        Try
            If Estado = tsWPF.Comun.EstadosAplicacion.Insertando Then
                DevExpress.Xpf.Core.DXMessageBox.Show("No se puede realizar esta operación sobre ejercicios nuevos", "Atención")
                Exit Sub
            End If

            bd = bdGestionSeltefen.gestionseltefenEntities.NuevoContexto
            Dim efct As bdGestionSeltefen.ejercicioscontables = bd.ejercicioscontables.FirstOrDefault(Function(x) x.idEjercicio = ra.idEjercicio)
            Dim efctN As bdGestionSeltefen.ejercicioscontables = bd.ejercicioscontables.OrderBy(Function(x) x.FechaInicio).FirstOrDefault(Function(x) x.FechaInicio > efct.FechaInicio)
            If efctN Is Nothing Then
                DevExpress.Xpf.Core.DXMessageBox.Show("Antes debe crear el nuevo ejercicio", "Información")
                Exit Sub
            End If

            Dim QuiereDestruirYcrear As Boolean = True

            If efct.FechaCierre.HasValue OrElse efctN.FechaCierre.HasValue Then
                DevExpress.Xpf.Core.DXMessageBox.Show("Alguno de los ejerccicios implicados ya están cerrados. Si desea volverlo a cerrar primero debe quitar dicha fecha.", "Atención")
                Exit Sub
            End If
            Dim afctc As bdGestionSeltefen.asientos = bd.asientos.FirstOrDefault(Function(x) x.idEjercicio = efct.idEjercicio And x.Tipo = bdGestionSeltefen.tiposasientos.Cierre)
            Dim afcta As bdGestionSeltefen.asientos = bd.asientos.FirstOrDefault(Function(x) x.idEjercicio = efctN.idEjercicio And x.Tipo = bdGestionSeltefen.tiposasientos.Apertura)
            ' One question covers both entries. If only one of them exists, a Yes still rebuilds
            ' both.
            If Not afctc Is Nothing OrElse Not afcta Is Nothing Then
                QuiereDestruirYcrear = DevExpress.Xpf.Core.DXMessageBox.Show("Ya existe un asiento de regularización/apertura en los ejercicios implicados. ¿Desea eliminar dichos asientos y generarlos de nuevo?", "Atención", MessageBoxButton.YesNo) = MessageBoxResult.Yes
            End If

            If QuiereDestruirYcrear Then
                If Not DevExpress.Xpf.Core.DXSplashScreen.IsActive Then DevExpress.Xpf.Core.DXSplashScreen.Show(Of tsWPF.SplashScreenJalberen)()
                DevExpress.Xpf.Core.DXSplashScreen.SetState($"Generando Cierre Ejercicio {efct.Descripcion} ...")

                ' The old closing entry is deleted and saved before the accounts are queried for
                ' the new one.
                If Not afctc Is Nothing Then
                    bd.asientos.DeleteObject(afctc)
                    bd.GuardarCambios()
                End If
                ' Takes the final accounts of this exercise whose number starts with 6 or 7,
                ' ordered by number. The list is loaded first, and the filter that drops zero
                ' TotalSaldo runs on the loaded list.
                Dim lctasA As IEnumerable(Of bdGestionSeltefen.cuentas) = bd.cuentas.Where(Function(x) x.idEjercicio = efct.idEjercicio And x.EsCuentaFinal And (
                                                                                             x.NumeroCuenta.StartsWith("6") Or
                                                                                             x.NumeroCuenta.StartsWith("7")
                                                                                             )).OrderBy(Function(X) X.NumeroCuenta).ToList.Where(Function(x) Not x.TotalSaldo = 0)

                Dim fAsCierre As New bdGestionSeltefen.asientos
                bd.asientos.AddObject(fAsCierre)
                With fAsCierre
                    .Fecha = efct.FechaFin
                    .idEjercicio = efct.idEjercicio
                    .idUsuario = bdGestionSeltefen.Utilidades.dsc.idUsuario
                    .Tipo = bdGestionSeltefen.tiposasientos.Cierre
                End With
                ' Each account produces two lines: one on the account itself and one on account
                ' "12900000", on opposite sides. For a 6-account with TotalSaldo 150.005, the
                ' account gets Haber 150.01 (rounded away from zero) and 12900000 gets Debe
                ' 150.01. For a 7-account with TotalSaldo -200, the account gets Debe 200 and
                ' 12900000 gets Haber 200.
                For Each pcta In lctasA
                    Dim fa As New bdGestionSeltefen.apuntes
                    fAsCierre.apuntes.Add(fa)
                    With fa
                        .idCuenta = efct.cuentas.First(Function(x) x.NumeroCuenta = pcta.NumeroCuenta).idCuenta
                        .Concepto = "A PERDIDAS Y GANANCIAS"
                        If pcta.NumeroCuenta.StartsWith("6") Then
                            .Debe = 0
                            .Haber = Math.Round(pcta.TotalSaldo, 2, MidpointRounding.AwayFromZero)
                        Else
                            .Debe = Math.Round(pcta.TotalSaldo * -1, 2, MidpointRounding.AwayFromZero)
                            .Haber = 0
                        End If
                        ' Importe adds the Debe of both lines of each pair. Since exactly one line
                        ' of the pair is on the debit side, each account adds its amount once, and
                        ' Importe ends as the total of the debit side.
                        fAsCierre.Importe = Math.Round(fAsCierre.Importe + .Debe, 2, MidpointRounding.AwayFromZero)
                    End With
                    Dim fb As New bdGestionSeltefen.apuntes
                    fAsCierre.apuntes.Add(fb)
                    With fb
                        ' If the exercise has no account "12900000", First throws. The catch then
                        ' shows the error after the closing entry has been added to the context,
                        ' before anything is saved.
                        .idCuenta = efct.cuentas.First(Function(x) x.NumeroCuenta = "12900000").idCuenta
                        .Concepto = pcta.Denominacion
                        If pcta.NumeroCuenta.StartsWith("6") Then
                            .Debe = Math.Round(pcta.TotalSaldo, 2, MidpointRounding.AwayFromZero)
                            .Haber = 0
                        Else
                            .Debe = 0
                            .Haber = Math.Round(pcta.TotalSaldo * -1, 2, MidpointRounding.AwayFromZero)
                        End If
                        fAsCierre.Importe = Math.Round(fAsCierre.Importe + .Debe, 2, MidpointRounding.AwayFromZero)
                    End With
                Next
                fAsCierre.Importe = Math.Round(fAsCierre.Importe, 2, MidpointRounding.AwayFromZero)
                bd.GuardarCambios()

                DevExpress.Xpf.Core.DXSplashScreen.SetState($"Generando Apertura Ejercicio {efctN.Descripcion} ...")
                If Not afcta Is Nothing Then
                    bd.asientos.DeleteObject(afcta)
                    bd.GuardarCambios()
                End If
                ' A new context is created after the closing is saved, and both exercises are read
                ' again through it, so the opening is built from fresh reads and not from entities
                ' cached before the save.
                bd = bdGestionSeltefen.gestionseltefenEntities.NuevoContexto
                efct = bd.ejercicioscontables.FirstOrDefault(Function(x) x.idEjercicio = ra.idEjercicio)
                efctN = bd.ejercicioscontables.OrderBy(Function(x) x.FechaInicio).FirstOrDefault(Function(x) x.FechaInicio > efct.FechaInicio)

                ' Balances are read at account-number length 8, the same longest length
                ' CopiaCuentas handles. Accounts whose TotalDebe minus TotalHaber is zero are left
                ' out.
                Dim lcvs As List(Of bdGestionSeltefen.vf_cuentas) = bdGestionSeltefen.vf_cuentas.Obtiene_vf_cuentas(bd, efct.idEjercicio, 8)

                Dim lctasB As List(Of bdGestionSeltefen.vf_cuentas) = lcvs.Where(Function(x) Not (x.TotalDebe - x.TotalHaber) = 0).OrderBy(Function(X) X.NumeroCuenta).ToList

                Dim fAsApertura As New bdGestionSeltefen.asientos
                bd.asientos.AddObject(fAsApertura)
                With fAsApertura
                    .Fecha = efctN.FechaInicio
                    .idEjercicio = efctN.idEjercicio
                    .idUsuario = bdGestionSeltefen.Utilidades.dsc.idUsuario
                    .Tipo = bdGestionSeltefen.tiposasientos.Apertura
                End With

                For Each pcta In lctasB
                    Dim fa As New bdGestionSeltefen.apuntes
                    fAsApertura.apuntes.Add(fa)
                    With fa
                        ' The line must point at the next exercise's account with the same number.
                        ' If that exercise lacks it, CopiaCuenta adds a copy of this year's
                        ' account to the context and returns it through pctal, and the copy is
                        ' saved together with the entry.
                        Dim pctal As bdGestionSeltefen.cuentas = efctN.cuentas.FirstOrDefault(Function(x) x.NumeroCuenta = pcta.NumeroCuenta)

                        If pctal Is Nothing Then
                            Dim pctaAnt As bdGestionSeltefen.cuentas = bd.cuentas.First(Function(x) x.idCuenta = pcta.idCuenta)
                            CopiaCuenta(bd, efctN, pctaAnt, pctal)
                        End If

                        .cuentas = pctal
                        .Concepto = "ASIENTO APERTURA"
                        ' A positive balance opens on the debit side and any other balance on the
                        ' credit side. For example, TotalSaldo -80.125 becomes Haber 80.13 and
                        ' Debe 0.
                        If pcta.TotalSaldo > 0 Then
                            .Haber = 0
                            .Debe = Math.Round(pcta.TotalSaldo, 2, MidpointRounding.AwayFromZero)
                        Else
                            .Haber = Math.Round(pcta.TotalSaldo * -1, 2, MidpointRounding.AwayFromZero)
                            .Debe = 0
                        End If
                        ' Unlike the closing entry, the running total here is rounded only once,
                        ' after the loop.
                        fAsApertura.Importe += .Debe
                    End With
                Next
                fAsApertura.Importe = Math.Round(fAsApertura.Importe, 2, MidpointRounding.AwayFromZero)
                bd.GuardarCambios()
                RefrescaUC()
                If DevExpress.Xpf.Core.DXSplashScreen.IsActive Then DevExpress.Xpf.Core.DXSplashScreen.Close()
                DevExpress.Xpf.Core.DXMessageBox.Show("Asiento de Regularización y Apertura creado correctamente.", "Atención")
            End If
        Catch ex As Exception
            FuncionesDinamicas.ErrorNoControladoAp(Me, ex)
            If DevExpress.Xpf.Core.DXSplashScreen.IsActive Then DevExpress.Xpf.Core.DXSplashScreen.Close()
            DevExpress.Xpf.Core.DXMessageBox.Show(ex.Message, "Error")
        Finally
            If DevExpress.Xpf.Core.DXSplashScreen.IsActive Then DevExpress.Xpf.Core.DXSplashScreen.Close()
        End Try
    End Sub

    ''' <summary>
    ''' The ids come from the list built in EstableceDataContextSecundarios. Id 3 fills the report
    ''' whose code is "BALSIT".
    ''' </summary>
    Private Sub ap_EjecutarAccion(sender As Object, e As ItemClickEventArgs, idAccion As Integer) Handles Me.EjecutarAccion
        Select Case idAccion
            Case 1
                GeneraAsientoRegularizacionYApertura()
            Case 2
                ReenumeraAsientosOficiales()
            Case 3
                GeneraInformeContable("BALSIT")
        End Select
    End Sub
    ''' <summary>
    ''' Fills the spreadsheet template of the report whose Codigo is given, for the exercise shown
    ''' and the exercise before it. The user picks where to save the file, and the result opens
    ''' afterwards. First throws if no report has that code. Cancelling the dialog ends the method
    ''' without creating anything.
    ''' </summary>
    Public Sub GeneraInformeContable(Codigo As String)
        Try
            If Estado = tsWPF.Comun.EstadosAplicacion.Insertando Then
                DevExpress.Xpf.Core.DXMessageBox.Show("No se puede realizar esta operación sobre ejercicios nuevos", "Atención")
                Exit Sub
            End If

            Dim FN As New Microsoft.Win32.SaveFileDialog
            Dim infCnt As bdGestionSeltefen.informescontables = bd.informescontables.First(Function(x) x.Codigo = Codigo)
            ' The suggested name is the report description, a space, today's date as dd-MM-yyyy,
            ' and ".xlsx".
            FN.FileName = $"{infCnt.Descripcion} {Now.ToString("dd-MM-yyyy")}"
            FN.Filter = "Fichero Excel | *.xlsx"
            FN.DefaultExt = "xlsx"
            FN.FileName += ".xlsx"
            FN.AddExtension = True

            Dim r? As Boolean = FN.ShowDialog
            If r.GetValueOrDefault Then
                bd = bdGestionSeltefen.gestionseltefenEntities.NuevoContexto
                If Not DevExpress.Xpf.Core.DXSplashScreen.IsActive Then DevExpress.Xpf.Core.DXSplashScreen.Show(Of tsWPF.SplashScreenJalberen)()
                DevExpress.Xpf.Core.DXSplashScreen.SetState($"Generando Informe ...")

                Dim fct = bd.ejercicioscontables.First(Function(x) x.idEjercicio = ra.idEjercicio)

                Dim [byte]() As Byte = infCnt.ficheros.Fichero
                Dim ms As New System.IO.MemoryStream([byte])
                Using wb As New DevExpress.Spreadsheet.Workbook
                ' The stored template is read as Xls only when its file name ends in ".xls";
                ' ".xlsx" and every other name are read as Xlsx. The output is always saved as
                ' Xlsx.
                If infCnt.ficheros.NombreFichero.ToLower.EndsWith(".xls") Then
                    wb.LoadDocument(ms, DevExpress.Spreadsheet.DocumentFormat.Xls)
                Else
                    wb.LoadDocument(ms, DevExpress.Spreadsheet.DocumentFormat.Xlsx)
                End If

                Dim lctasB As List(Of bdGestionSeltefen.cuentas) = fct.cuentas.ToList
                Dim lctasBant As New List(Of bdGestionSeltefen.cuentas)
                ' The previous exercise is the one with the latest FechaInicio before this one's.
                ' With none, every field ending in "ejant", and "ejercicioant", leaves its cell
                ' untouched.
                Dim pEjercicioAnt As bdGestionSeltefen.ejercicioscontables = bd.ejercicioscontables.OrderByDescending(Function(x) x.FechaInicio).FirstOrDefault(Function(x) x.FechaInicio < fct.FechaInicio)
                If Not pEjercicioAnt Is Nothing Then
                    lctasBant = pEjercicioAnt.cuentas.ToList
                End If

                For Each ce In infCnt.celdasinformescontables
                    ' The cell address joins the column letters and the row number. Column "C" and
                    ' row 12 give "C12".
                    Dim dir As String = ce.Columna & ce.Fila.ToString
                    Try
                        ' NombreCampo picks the value for the cell. Names not listed here leave
                        ' the cell as it is in the template.
                        Select Case ce.NombreCampo.ToLower
                            Case "totalsaldoejant"
                                If Not pEjercicioAnt Is Nothing Then wb.Worksheets(ce.Hoja).Cells(dir).Value = ObtieneTotalSaldo(lctasBant, ce)
                            Case "totalsaldo"
                                wb.Worksheets(ce.Hoja).Cells(dir).Value = ObtieneTotalSaldo(lctasB, ce)
                            Case "totalsaldoac"
                                wb.Worksheets(ce.Hoja).Cells(dir).Value = ObtieneTotalSaldoAC(lctasB, ce)
                            Case "totalsaldoacejant"
                                If Not pEjercicioAnt Is Nothing Then wb.Worksheets(ce.Hoja).Cells(dir).Value = ObtieneTotalSaldoAC(lctasBant, ce)
                            Case "ejercicio"
                                wb.Worksheets(ce.Hoja).Cells(dir).Value = fct.Descripcion
                            Case "ejercicioant"
                                If Not pEjercicioAnt Is Nothing Then wb.Worksheets(ce.Hoja).Cells(dir).Value = pEjercicioAnt.Descripcion
                        End Select

                    Catch ex As Exception
                        ' Any failure on one cell is rethrown with its sheet and address added to
                        ' the message. The outer catch shows that message, and the loop stops
                        ' there.
                        Throw New Exception($"Error en Hoja {ce.Hoja.ToString} Columna {dir} {ex.Message}", ex)
                    End Try
                Next
                wb.SaveDocument(FN.FileName, DevExpress.Spreadsheet.DocumentFormat.Xlsx)
                End Using

                If DevExpress.Xpf.Core.DXSplashScreen.IsActive Then DevExpress.Xpf.Core.DXSplashScreen.Close()

                Process.Start(FN.FileName)
            End If

        Catch ex As Exception
            FuncionesDinamicas.ErrorNoControladoAp(Me, ex)
            If DevExpress.Xpf.Core.DXSplashScreen.IsActive Then DevExpress.Xpf.Core.DXSplashScreen.Close()
            DevExpress.Xpf.Core.DXMessageBox.Show(ex.Message, "Error")
        End Try
    End Sub
    ''' <summary>
    ''' Adds up, over the account numbers mapped to the report cell, each matching account's
    ''' TotalSaldo times the mapping's Factor. Numbers missing from ctas add nothing. SoloSiNegativo
    ''' keeps only negative balances. Otherwise SoloSiPositivo keeps only positive ones, so with
    ''' both flags set only negative balances count. For balances 100 and -40 with Factor -1, no
    ''' flag gives -60, and SoloSiNegativo gives 40.
    ''' </summary>
    Private Function ObtieneTotalSaldo(ctas As List(Of bdGestionSeltefen.cuentas), c As bdGestionSeltefen.celdasinformescontables) As Double
        ObtieneTotalSaldo = 0

        Dim lc As List(Of bdGestionSeltefen.cuentasceldasinformescontables) = c.cuentasceldasinformescontables.ToList
        For Each cc In lc
            Dim pc As bdGestionSeltefen.cuentas = ctas.FirstOrDefault(Function(x) x.NumeroCuenta = cc.NumeroCuenta)
            If Not pc Is Nothing Then
                If cc.SoloSiNegativo Then
                    If pc.TotalSaldo < 0 Then ObtieneTotalSaldo += pc.TotalSaldo * cc.Factor
                Else
                    If cc.SoloSiPositivo Then
                        If pc.TotalSaldo > 0 Then ObtieneTotalSaldo += pc.TotalSaldo * cc.Factor
                    Else
                        ObtieneTotalSaldo += pc.TotalSaldo * cc.Factor
                    End If
                End If

            End If
        Next
    End Function
    ''' <summary>
    ''' Same rules as ObtieneTotalSaldo, applied to TotalSaldoAntesCierre instead of TotalSaldo.
    ''' </summary>
    Private Function ObtieneTotalSaldoAC(ctas As List(Of bdGestionSeltefen.cuentas), c As bdGestionSeltefen.celdasinformescontables) As Double
        ObtieneTotalSaldoAC = 0

        Dim lc As List(Of bdGestionSeltefen.cuentasceldasinformescontables) = c.cuentasceldasinformescontables.ToList
        For Each cc In lc
            Dim pc As bdGestionSeltefen.cuentas = ctas.FirstOrDefault(Function(x) x.NumeroCuenta = cc.NumeroCuenta)
            If Not pc Is Nothing Then
                If cc.SoloSiNegativo Then
                    If pc.TotalSaldoAntesCierre < 0 Then ObtieneTotalSaldoAC += pc.TotalSaldoAntesCierre * cc.Factor
                Else
                    If cc.SoloSiPositivo Then
                        If pc.TotalSaldoAntesCierre > 0 Then ObtieneTotalSaldoAC += pc.TotalSaldoAntesCierre * cc.Factor
                    Else
                        ObtieneTotalSaldoAC += pc.TotalSaldoAntesCierre * cc.Factor
                    End If
                End If
            End If
        Next
    End Function

    ''' <summary>
    ''' Marks a cell range as a group row: bold font, light cyan fill, and dash-dot lines on all
    ''' four borders.
    ''' </summary>
    Private Sub EstableceEstiloGrupo(rg As DevExpress.Spreadsheet.CellRange)
        Dim f As DevExpress.Spreadsheet.Formatting = rg.BeginUpdateFormatting
        f.Font.Bold = True
        f.Fill.BackgroundColor = System.Drawing.Color.LightCyan
        f.Borders.BottomBorder.LineStyle = DevExpress.Spreadsheet.BorderLineStyle.DashDot
        f.Borders.TopBorder.LineStyle = DevExpress.Spreadsheet.BorderLineStyle.DashDot
        f.Borders.LeftBorder.LineStyle = DevExpress.Spreadsheet.BorderLineStyle.DashDot
        f.Borders.RightBorder.LineStyle = DevExpress.Spreadsheet.BorderLineStyle.DashDot
    End Sub
    Private Sub ucEjercicioContable_EstadoCambiado(EstadoAnterior As tsWPF.Comun.EstadosAplicacion, EstadoNuevo As tsWPF.Comun.EstadosAplicacion) Handles Me.EstadoCambiado

    End Sub
End Class
