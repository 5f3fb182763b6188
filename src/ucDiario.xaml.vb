' Implements a WPF editor for one accounting entry (asiento) and its lines (apuntes), which are
' shown in the gcApuntes grid. ObtieneBD creates the context held in bd, and EstableceDCPrincipal
' depends on it having run, because bd is assigned nowhere else. EstableceDCPrincipal either
' builds a new entry or loads one, stores it in ra, and makes it both the DataContext and the grid
' source. Grid and picker handlers then fill each line's account number, description and concept.
' AntesGuardar checks that the entry balances, that its date falls in an open fiscal year, and
' resolves idCuenta for each line. DespuesGuardar keeps the saved id so that the next load fetches
' that entry.
Imports DevExpress.Data.Filtering
Imports System.Data.Entity
Imports System.Data.Objects
Imports bdGestionSeltefen.Utilidades
Imports DevExpress.Xpf.Bars
Imports tsWPF.Comun
Imports tsl5.Extensiones.StringExtensions
Imports DevExpress.Xpf.Editors
Imports bdGestionSeltefen
Imports DevExpress.Xpf.Grid
Imports System.Windows.Threading
Imports DevExpress.Xpf.Core
Imports DevExpress.XtraPrinting.Native.WebClientUIControl
Imports System.Windows.Markup
Imports System.ComponentModel

Public Class ucDiario
	Inherits tsUserControl

#Region "Variables privadas"
	''' <summary>
	''' Context shared by every query and by the pickers opened from here; entities read through it
	''' are tracked, and ErrorGuardando inspects them.
	''' </summary>
	Private bd As gestionseltefenEntities
	''' <summary>
	''' Id of the entry to load; Nothing means EstableceDCPrincipal builds a new entry.
	''' DespuesGuardar overwrites it after a save.
	''' </summary>
	Private _idAsiento As Integer?
	''' <summary>
	''' Alert text block, captured by TbAlerta_Loaded the first time it loads; EstableceAlerta does
	''' nothing while it is Nothing.
	''' </summary>
	Private tbAlerta As TextBlock
	''' <summary>
	''' Entry being edited; EstableceDCPrincipal makes it the same object as DataContext.
	''' </summary>
	Dim ra As asientos

#End Region

#Region "Constructores"
	Public Sub New(Optional ByVal idAsiento As Integer? = Nothing)
		InitializeComponent()
		_idAsiento = idAsiento
	End Sub
#End Region

#Region "Propiedades"
	''' <summary>
	''' Key of the open record: "Asiento.&lt;idAsiento&gt;" when loaded, "Asiento.Nuevo" when new.
	''' It reads DataContext, so it needs EstableceDCPrincipal to have run first.
	''' </summary>
	Public Overrides ReadOnly Property idRegistroAplicacionActual As String
		Get
			If Estado = EstadosAplicacion.Nuevo Then Return "Asiento.Nuevo"
			Dim ac As asientos = Me.DataContext
			Return "Asiento." & ac.idAsiento.ToString
		End Get
	End Property
	Public Overrides ReadOnly Property DescripcionRegistro As String
		Get
			Return "Asientos"
		End Get
	End Property
	Public Overrides ReadOnly Property NombreTablaBase As String
		Get
			Return "asientos"
		End Get
	End Property
#End Region

#Region "Métodos"

	''' <summary>
	''' The shared action combo is filled only while its ItemsSource is Nothing, so reopening the
	''' screen does not rebuild it. The first action is preselected; ids 1 and 2 match the cases in
	''' ucDiario_EjecutarAccion.
	''' </summary>
	Public Overrides Sub EstableceDataContextSecundarios(Optional Background As Boolean = False)
		cbTipoDocumento.ItemsSource = apuntes.ListaTiposDocumentos
		If ContenedorAplicacion.cbAcciones.ItemsSource Is Nothing Then
			Dim acciones As New List(Of Accion)
			acciones.Add(New Accion With {.idAccion = 1, .Descripcion = "LEE ASIENTO MODELO"})
			acciones.Add(New Accion With {.idAccion = 2, .Descripcion = "COPIA ASIENTO ACTUAL COMO ASIENTO MODELO"})
			ContenedorAplicacion.cbAcciones.ItemsSource = acciones
			ContenedorAplicacion.beAcciones.EditValue = acciones.First.idAccion
		End If

	End Sub

	Public Overrides Sub EstableceTitulo()
		' With no docpanel the control is hosted in a window, which is cast to dxwGenerica to set
		' its title. Otherwise the panel Tag follows the same key format as
		' idRegistroAplicacionActual.
		If docpanel Is Nothing Then
			Dim cc As dxwGenerica = Window.GetWindow(Me)
			cc.Title = "Agregar nuevo asiento"
		Else
			If Estado = EstadosAplicacion.Cargado Then
				Dim ac As asientos = Me.DataContext
				docpanel.Caption = "Asiento " & ac.idAsiento.ToString
				docpanel.Tag = "Asiento." & ac.idAsiento.ToString
			Else
				docpanel.Caption = "Asiento Nuevo"
				docpanel.Tag = "Asiento.Nuevo"
			End If
		End If

	End Sub

	Public Overrides Sub Cargado()
		Tipo_ucControlBusqueda = GetType(ucDiarios)
	End Sub

	''' <summary>
	''' Returns Nuevo or Cargado according to which branch ran; FuerzaNuevo forces a new entry even
	''' when _idAsiento has a value.
	''' </summary>
	Public Overrides Function EstableceDCPrincipal(Optional Background As Boolean = False, Optional FuerzaNuevo As Boolean = False, Optional Refrescar As Boolean = False) As EstadosAplicacion
		Dim r As EstadosAplicacion
		Dim ac As ejerciciosContables
		If FuerzaNuevo OrElse Not _idAsiento.HasValue Then
			ra = New asientos
			ra.Fecha = Today
			ra.FechaIntroduccion = Now
			' Picks the open fiscal year (FechaCierre Nothing) whose range contains today.
			ac = bd.ejercicioscontables.FirstOrDefault(Function(x) ra.Fecha >= x.FechaInicio And ra.Fecha <= x.FechaFin And x.FechaCierre Is Nothing)
			If ac Is Nothing Then
				' Fallback: the open year with the latest FechaInicio, and the entry date moves to
				' that year's start. Example: if today only lies in a closed year and the newest
				' open year starts on 1 January, Fecha becomes that 1 January. First throws if no
				' year is open.
				ac = (From x In bd.ejercicioscontables Where x.FechaCierre Is Nothing Order By x.FechaInicio Descending).First
				ra.Fecha = ac.FechaInicio
			End If
			ra.ejercicioscontables = ac
			ra.idEjercicio = ac.idEjercicio
			ra.Tipo = tiposasientos.Normal
			ra.Punteado = False
			r = EstadosAplicacion.Nuevo
			' The author is the user from Utilidades.dsc; First throws if that id is not in
			' usuarios.
			ra.usuarios = bd.usuarios.First(Function(x) x.idUsuario = Utilidades.dsc.idUsuario)
		Else
			' First throws when no entry has this id.
			ra = bd.asientos.First(Function(x) x.idAsiento = _idAsiento)
			r = EstadosAplicacion.Cargado
		End If
		Me.DataContext = ra
		' Called after DataContext is set and before the grid is bound to the lines collection.
		ra.RellenaCuentaTmp()
		gcApuntes.ItemsSource = ra.apuntes

		Return r
	End Function

	Public Overrides Function ObtieneBD() As Object
		bd = gestionseltefenEntities.NuevoContexto(False, False, True, Nothing, True, Nothing)
		Return bd
	End Function


	Public Overrides Function ObtienePermisos() As tsWPF.Permisos
		Return Utilidades.ObtienePermisos(bd, "AP.CONTABILIDAD", Utilidades.dsc.idUsuario)
	End Function


	''' <summary>
	''' Validation runs before saving. Errors go into a Hashtable; if any exist, it is handed back
	''' through MensajesError and Cancelar stops the save.
	''' </summary>
	Private Sub ucDiario_AntesGuardar(sender As Object, e As ItemClickEventArgs, ByRef Cancelar As Boolean, ByRef MensajesError As Hashtable, OpcionGuardado As Integer) Handles Me.AntesGuardar
		Dim errores As New Hashtable
		'Comprobamos que el asiento cuadra
		Dim totd = Math.Round(ra.apuntes.Sum(Function(x) x.Debe), 2, MidpointRounding.AwayFromZero)
		Dim toth = Math.Round(ra.apuntes.Sum(Function(x) x.Haber), 2, MidpointRounding.AwayFromZero)
		If totd <> toth Then
			errores.Add("Almacenar-SUMA", "La suma del Debe no coincide con la suma del Haber")
		Else
			' The two-line rule is checked only when the totals balance. An entry with no lines
			' has 0 = 0 totals, so it reaches this check.
			If ra.apuntes.Count < 2 Then
				errores.Add("Almacenar-Apuntes", "Es obligatorio meter al menos 2 apuntes")
			End If
		End If
		' A line of type Factura with a Nothing or empty document number fails; NothingAVacio lets
		' Nothing compare as "".
		If ra.apuntes.Any(Function(x) x.TipoDocumento = tipoDocumentoApunte.Factura And NothingAVacio(x.NumeroDocumento) = "") Then
			errores.Add("Almacenar-FaltaNumeroDocumento", "Es obligatorio meter el nº de documento en los apuntes de tipo factura")
		End If
		' Drops the time part so the fiscal-year range comparison below uses the date alone.
		ra.Fecha = ra.Fecha.Date
		Dim ac = bd.ejercicioscontables.FirstOrDefault(Function(x) ra.Fecha >= x.FechaInicio And ra.Fecha <= x.FechaFin And x.FechaCierre.HasValue = False)
		If ac Is Nothing Then
			errores.Add("Almacenar-EjercicioNoAbiertooCerrado", "El ejercicio según la fecha del asiento no se ha abierto o ya se cerró")
		End If

		' New entries get their entry timestamp from tsl5.bbdd.AhoraMysql through the context,
		' replacing the Now set at creation, and the current user id.
		If Estado = EstadosAplicacion.Nuevo Then
			ra.FechaIntroduccion = tsl5.bbdd.AhoraMysql(bd)
			ra.idUsuario = Utilidades.dsc.idUsuario
		End If

		If errores.Count > 0 Then
			MensajesError = errores
			Cancelar = True
		Else
			' ac is not Nothing here, because a missing year adds an error and takes the other
			' branch.
			ra.ejercicioscontables = ac
			ra.idEjercicio = ac.idEjercicio
			ra.EjercicioTmp = ac.Descripcion
			For Each ap In ra.apuntes
				' Resolves each line's idCuenta from its NumeroCuentaTmp within the entry's fiscal
				' year. First throws if that number is missing in the year.
				ap.idCuenta = bd.cuentas.First(Function(x) x.idEjercicio = ra.idEjercicio And x.NumeroCuenta = ap.NumeroCuentaTmp).idCuenta
				If ap.asientos Is Nothing Then ap.asientos = ra
			Next
			' Importe stores the debit total, which equals the credit total once the check above
			' passed.
			ra.Importe = totd
		End If
	End Sub

	''' <summary>
	''' Field-level validation; only the "fecha" field is handled. A failure is returned through ev
	''' with Critical severity.
	''' </summary>
	Private Sub ucDiario_ValidarControl(sender As Object, e As ValidationEventArgs, ByRef ev As ErrorValidacion, ByRef ValorOriginalCambiado As Object) Handles Me.ValidarControl
		Try
			Dim pr As PropiedadesTS = sender.parent.propiedadests
			If pr IsNot Nothing Then
				Select Case pr.NombreCampo.ToLower
					Case "fecha"

						Dim fn As Date = CDate(e.Value)
						fn = fn.Date
						' Nothing is checked when the new date equals the stored one.
						If fn <> ra.Fecha Then
							Dim ac As ejerciciosContables
							Dim lejerciciosc As List(Of ejerciciosContables) = bd.ejercicioscontables.ToList
							' The new date must fall in an open fiscal year. The years are loaded
							' into a list because a second lookup follows.
							ac = lejerciciosc.FirstOrDefault(Function(x) fn >= x.FechaInicio And fn <= x.FechaFin And x.FechaCierre Is Nothing)
							If ac Is Nothing Then
								ev = New ErrorValidacion(CType(sender.parent.propiedadests, PropiedadesTS).NumeroObjeto, sender, "No existe ningún ejercicio abierto con la fecha indicada", Nothing, DevExpress.XtraEditors.DXErrorProvider.ErrorType.Critical)
							Else
								' The current year is found from the old date, with no open/closed
								' filter.
								Dim ejercicioActual As ejerciciosContables = lejerciciosc.FirstOrDefault(Function(x) x.FechaInicio <= ra.Fecha And x.FechaFin >= ra.Fecha)
								' A year switch is evaluated only when there are at least two
								' lines and the years differ. Otherwise ucDiario_CampoActualizado
								' reassigns the year after the value is stored.
								If ejercicioActual IsNot Nothing AndAlso ra.apuntes.Count > 1 Then
									Dim ncs As String = ""
									If ejercicioActual.idEjercicio <> ac.idEjercicio Then
										For Each apu In ra.apuntes
											' Collects every line account number that does not
											' exist in the target year, each followed by a comma,
											' for example "4300001,5720001,".
											Dim nc As String = apu.cuentas.NumeroCuenta
											If Not bd.cuentas.Any(Function(x) x.NumeroCuenta = nc And x.idEjercicio = ac.idEjercicio) Then
												ncs &= nc & ","
											End If

										Next
										If ncs <> "" Then
											ev = New ErrorValidacion(CType(sender.parent.propiedadests, PropiedadesTS).NumeroObjeto, sender, "En el ejercicio de la fecha indicada, no existen las cuentas " & ncs, Nothing, DevExpress.XtraEditors.DXErrorProvider.ErrorType.Critical)
										Else
											' Every account exists in the new year, so the entry
											' moves there. NumeroAsiento is cleared, and the
											' temporary account fields and the year editor are
											' refreshed.
											ra.ejercicioscontables = ac
											ra.idEjercicio = ac.idEjercicio
											ra.NumeroAsiento = Nothing
											ra.RellenaCuentaTmp()
											teEjercicio.EditValue = ac.Descripcion
										End If
									End If
								End If
							End If
						End If
				End Select
			End If
		Catch ex As Exception
			ErrorNoControladoAp(Me, ex)
			DXMessageBox.Show(ex.Message, "Error")
		End Try
	End Sub

	''' <summary>
	''' Account picker limited to the entry's fiscal year. If there is no current row, a new row is
	''' added first.
	''' </summary>
	Private Sub BtCuenta_DefaultButtonClick(sender As Object, e As RoutedEventArgs)
		Try
			Dim dlg As New dxwCuentas(bd, ra.idEjercicio)
			If dlg.ShowDialog Then
				If gcApuntes.CurrentItem Is Nothing Then
					tvApuntes.AddNewRow(False)
				End If
				If tvApuntes.ActiveEditor Is Nothing Then
					' The editor is opened later at Render priority, so it may still be inactive
					' below; the value is therefore also written to the row object.
					Dispatcher.BeginInvoke(New Action(Sub() tvApuntes.ShowEditor(False)), DispatcherPriority.Render)
				End If
				Dim ap As apuntes = gcApuntes.CurrentItem
				Dim c = bd.cuentas.First(Function(x) x.idCuenta = dlg.idCuenta)
				ap.NumeroCuentaTmp = c.NumeroCuenta
				ap.DescripcionCuentaTmp = c.Denominacion
				If tvApuntes.ActiveEditor IsNot Nothing Then
					tvApuntes.ActiveEditor.EditValue = c.NumeroCuenta
				End If
				' Posting, refreshing the row and moving to the next cell make the grid show the
				' chosen account and leave the focus on the following column.
				tvApuntes.PostEditor()
				gcApuntes.RefreshRow(tvApuntes.FocusedRowHandle)
				tvApuntes.MoveNextCell()

			End If
		Catch ex As Exception
			ErrorNoControladoAp(Me, ex)
			DXMessageBox.Show(ex.Message, "Error")
		End Try
	End Sub

	''' <summary>
	''' When the account number cell changes, the number is expanded and the description and linked
	''' account are filled from the entry's year.
	''' </summary>
	Private Sub tvApuntes_CellValueChanged(sender As Object, e As DevExpress.Xpf.Grid.CellValueChangedEventArgs) Handles tvApuntes.CellValueChanged
		Try
			Dim ac As apuntes = e.Row
			If ac IsNot Nothing Then
				Select Case e.Column.FieldName.ToLower()
					Case "numerocuentatmp"
						Dim nc As String = NothingAVacio(ac.NumeroCuentaTmp)
						If nc.Contains(".") Then
							' A dot is shorthand for padding zeros: it is replaced with enough
							' zeros to reach 8 characters, then passed through Acortar with 8.
							' Example: "43.1" has length 4, so the dot becomes "00000", giving
							' "43000001".
							nc = nc.Replace(".", "0".PadRight(9 - nc.Length, "0"))
							nc = Acortar(nc, 8)
							ac.NumeroCuentaTmp = nc
						End If
						Dim cta As cuentas = bd.cuentas.FirstOrDefault(Function(x) x.NumeroCuenta = nc And x.idEjercicio = ra.idEjercicio)
						' An unknown number leaves the description and account untouched here;
						' GcNumeroCuenta_Validate rejects it.
						If cta IsNot Nothing Then
							ac.DescripcionCuentaTmp = cta.Denominacion
							ac.cuentas = cta
						End If
						gcApuntes.RefreshRow(tvApuntes.FocusedRowHandle)
				End Select
			End If
		Catch ex As Exception
			ErrorNoControladoAp(Me, ex)
			DXMessageBox.Show(ex.Message, "Error")
		End Try
	End Sub

	''' <summary>
	''' Concept picker; it fills both the text and idConcepto of the current line, adding a row
	''' first if none is current.
	''' </summary>
	Private Sub BtConcepto_DefaultButtonClick(sender As Object, e As RoutedEventArgs)
		Try
			Dim dlg As New dxwConceptosPredefinidos(bd)
			If dlg.ShowDialog Then
				If gcApuntes.CurrentItem Is Nothing Then
					tvApuntes.AddNewRow(False)
				End If
				Dim ac As apuntes = gcApuntes.CurrentItem
				If tvApuntes.ActiveEditor Is Nothing Then
					Dispatcher.BeginInvoke(New Action(Sub() tvApuntes.ShowEditor(False)), DispatcherPriority.Render)
				End If
				Dim cnc = bd.conceptosapuntes.First(Function(x) x.idConcepto = dlg.idConcepto)
				ac.Concepto = cnc.Concepto
				ac.idConcepto = cnc.idConcepto
				If tvApuntes.ActiveEditor IsNot Nothing Then
					tvApuntes.ActiveEditor.EditValue = cnc.Concepto
				End If
				tvApuntes.PostEditor()
				' CloseEditor after PostEditor ends editing, so the grid displays the concept just
				' set on the row.
				tvApuntes.CloseEditor()
				gcApuntes.RefreshRow(tvApuntes.FocusedRowHandle)
				tvApuntes.MoveNextCell()
			End If
		Catch ex As Exception
			ErrorNoControladoAp(Me, ex)
			DXMessageBox.Show(ex.Message, "Error")
		End Try
	End Sub

	Private Sub tvApuntes_ValidateRow(sender As Object, e As GridRowValidationEventArgs) Handles tvApuntes.ValidateRow
		Try
			Dim errores As New Hashtable
			' Errors from an earlier validation of this row are cleared by their key prefix
			' "TSGC-<object number>:<row handle>:" before new ones are added.
			ErroresValidacion.LimpiarErrores("TSGC-" & gcApuntes.PropiedadesTS.NumeroObjeto.ToString & ":" & e.RowHandle.ToString & ":")
			Dim ap As apuntes = e.Row
			' Exactly one of Debe and Haber must be non-zero. Debe 50 with Haber 0 passes; 0 with
			' 0, or 50 with 20, fails.
			If ap.Debe <> 0 And ap.Haber <> 0 Then errores.Add("ValoresEnDebeYHaber", "Los asientos no pueden tener valor en el debe y el haber al mismo tiempo")
			If ap.Debe = 0 And ap.Haber = 0 Then errores.Add("Valor0EnDebeYHaber", "Los asientos deben tener algún valor en el debe y el haber")
			If errores.Count > 0 Then AgregaErroresTSGC(gcApuntes, errores, e)
		Catch ex As Exception
			ErrorNoControladoAp(Me, ex)
			DXMessageBox.Show(ex.Message, "Error")
		End Try
	End Sub

	''' <summary>
	''' Once the entry is loaded and its fiscal year has a FechaCierre, EstableceSoloLectura(False)
	''' is called. The alert is refreshed on every state change.
	''' </summary>
	Private Sub apCL_EstadoCambiado(EstadoAnterior As EstadosCablin, EstadoNuevo As EstadosCablin) Handles Me.EstadoCambiado
		Try
			Select Case EstadoNuevo
				Case EstadosCablin.Cargado
					Dim ap As asientos = Me.DataContext
					If ap.ejercicioscontables.FechaCierre IsNot Nothing Then
						EstableceSoloLectura(False)
					End If
			End Select
			EstableceAlerta()
		Catch ex As Exception
			ErrorNoControladoAp(Me, ex)
			DXMessageBox.Show(ex.Message, "Error")
		End Try
	End Sub

	''' <summary>
	''' Loaded can fire again; only the first sender is kept and the alert is applied immediately.
	''' </summary>
	Private Sub TbAlerta_Loaded(sender As Object, e As RoutedEventArgs)
		Try
			If tbAlerta Is Nothing Then
				tbAlerta = sender
				EstableceAlerta()
			End If
		Catch ex As Exception
			ErrorNoControladoAp(Me, ex)
			DXMessageBox.Show(ex.Message, "Error")
		End Try
	End Sub

	''' <summary>
	''' The alert shows, and plays the sbBlink storyboard from resources, when the fiscal year
	''' starts in a calendar year other than the current one. Example: a year starting the previous
	''' January shows "Atención: Ejercicio &lt;description&gt;".
	''' </summary>
	Private Sub EstableceAlerta()
		Try
			If tbAlerta IsNot Nothing Then
				Dim ac As asientos = Me.DataContext
				If ac.ejercicioscontables IsNot Nothing AndAlso ac.ejercicioscontables.FechaInicio.Year <> Now.Year Then
					tbAlerta.Visibility = Visibility.Visible
					Dim de As String = ac.ejercicioscontables.Descripcion
					tbAlerta.Text = "Atención: Ejercicio " & de
					Dim sb As Animation.Storyboard = FindResource("sbBlink")
					Animation.Storyboard.SetTarget(sb, tbAlerta)
					BeginStoryboard(sb)
				Else
					tbAlerta.Visibility = Visibility.Hidden
				End If
			End If
		Catch ex As Exception
			ErrorNoControladoAp(Me, ex)
			DXMessageBox.Show(ex.Message, "Error")
		End Try
	End Sub


	''' <summary>
	''' Cell validation for the account number; only accounts marked EsCuentaFinal in the entry's
	''' year are accepted.
	''' </summary>
	Private Sub GcNumeroCuenta_Validate(sender As Object, e As GridCellValidationEventArgs)
		Try
			If e IsNot Nothing Then
				If e.Value IsNot Nothing Then
					If gcApuntes.CurrentItem Is Nothing Then
						tvApuntes.AddNewRow(False)
					End If
					Dim nc As String = e.Value.ToString
					' The typed value is tried as is first; the dot expansion is attempted only
					' when that fails, and an error is set if the expanded form also fails.
					If Not bd.cuentas.Any(Function(x) x.NumeroCuenta = nc And x.EsCuentaFinal And x.idEjercicio = ra.idEjercicio) Then
						If nc.Contains(".") Then
							nc = nc.Replace(".", "0".PadRight(9 - nc.Length, "0"))
							nc = Acortar(nc, 8)
						End If
						If Not bd.cuentas.Any(Function(x) x.NumeroCuenta = nc And x.EsCuentaFinal And x.idEjercicio = ra.idEjercicio) Then
							e.SetError("Nº de cuenta incorrecto")
						Else
							Dim ap As apuntes = gcApuntes.CurrentItem
							ap.NumeroCuentaTmp = nc
						End If
					Else
						Dim ap As apuntes = gcApuntes.CurrentItem
						ap.NumeroCuentaTmp = nc
					End If
				End If
			End If
		Catch ex As Exception
			ErrorNoControladoAp(Me, ex)
			DXMessageBox.Show(ex.Message, "Error")
		End Try
	End Sub

	Private Sub VerDocumento_Click(sender As Object, e As RoutedEventArgs)
		If gcApuntes.CurrentItem IsNot Nothing Then
			Dim rap As apuntes = gcApuntes.CurrentItem
			VerDocumentoApunte(bd, rap)
		End If
	End Sub

	''' <summary>
	''' Shared so it can be called with any context and line. It only opens receipts, looked up by
	''' CodigoRecibo; other non-zero types show a message, and an empty number or type 0 does
	''' nothing.
	''' </summary>
	Friend Shared Sub VerDocumentoApunte(bd As gestionseltefenEntities, ap As apuntes)
		If NothingAVacio(ap.NumeroDocumento) <> "" AndAlso ap.TipoDocumento <> 0 Then
			If ap.TipoDocumento = tipoDocumentoApunte.Recibo Then
				Dim r = bd.recibos.FirstOrDefault(Function(x) x.CodigoRecibo = ap.NumeroDocumento)
				If r IsNot Nothing Then
					Dim pantallaRecibo As New ucRecibo(r.idRecibo, Nothing, Nothing)
					AbrirAp(pantallaRecibo, "")
				Else
					DXMessageBox.Show("El recibo no se encuentra", "Atención")
				End If
			Else
				DXMessageBox.Show("Tipo de documento no disponible", "Atención")
			End If
		End If
	End Sub

	Private Sub ucDiario_DespuesGuardar(sender As Object, e As ItemClickEventArgs, OpcionGuardado As Integer) Handles Me.DespuesGuardar
		' Keeps the saved id so a later EstableceDCPrincipal without FuerzaNuevo reloads this
		' entry.
		_idAsiento = ra.idAsiento
		ra.RefrescaExtensiones()
	End Sub

	Private Sub ucDiario_EjecutarAccion(sender As Object, e As ItemClickEventArgs, idAccion As Integer) Handles Me.EjecutarAccion
		Select Case idAccion
			Case 1

				' A template can be loaded only into a new entry that has no lines and a fiscal
				' year.
				If Estado = EstadosAplicacion.Nuevo AndAlso ra.apuntes.Count = 0 AndAlso ra.idEjercicio > 0 Then
					Dim dlg As New dxwAsientosModelo(bd)
					If dlg.ShowDialog Then
						Dim asm As asientosmodelos = bd.asientosmodelos.First(Function(x) x.idAsientoModelo = dlg.idAsientoModelo)
						ra.idAsientoModelo = asm.idAsientoModelo
						' Template lines are copied in Orden order; accounts are matched by number
						' in the entry's year.
						For Each apm In asm.apuntesmodelo.OrderBy(Function(x) x.Orden)
							Dim ap As New apuntes
							Dim cta As cuentas = bd.cuentas.FirstOrDefault(Function(x) x.idEjercicio = ra.idEjercicio And x.NumeroCuenta = apm.NumeroCuenta)
							If cta IsNot Nothing Then
								ap.DescripcionCuentaTmp = cta.Denominacion
								ap.NumeroCuentaTmp = cta.NumeroCuenta
								ap.cuentas = cta
								ap.Concepto = apm.Concepto
								ap.Debe = apm.Debe
								ap.Haber = apm.Haber
								ap.idConcepto = apm.idConcepto
								ap.NumeroDocumento = apm.NumeroDocumento
								' A Nothing document type from the template becomes 0.
								ap.TipoDocumento = If(apm.TipoDocumento, 0)
							Else
								' When the account is missing, a message is shown and the line is
								' still added below with no values copied.
								DXMessageBox.Show("Cuenta " & apm.NumeroCuenta & " no existente.", "Atención")
							End If
							ra.apuntes.Add(ap)
						Next
						gcApuntes.RefreshData()
					End If
				Else
					DXMessageBox.Show("Solo se pueden leer apuntes si aún está sin apuntes y tiene fecha", "Atención")
				End If
			Case 2
				' Action 2 opens the template screen for this entry when the save button is
				' disabled, or when Guardar returns False.
				Dim canc As Boolean = Not ContenedorAplicacion.btGuardar.IsEnabled
				If canc OrElse Not Guardar(Nothing, Nothing, True, True, 0) Then
					Dim pantallaAsientoModelo As New ucAsientoModelo(Nothing, ra.idAsiento)
					AbrirAp(pantallaAsientoModelo, "")
				End If
		End Select
	End Sub

	''' <summary>
	''' F6 opens the account or concept picker for the current column, after opening the cell
	''' editor.
	''' </summary>
	Private Sub tvApuntes_PreviewKeyDown(sender As Object, e As KeyEventArgs) Handles tvApuntes.PreviewKeyDown
		If e.Key = Input.Key.F6 Then
			Select Case gcApuntes.CurrentColumn.FieldName.ToLower
				Case "numerocuentatmp"
					tvApuntes.ShowEditor(False)
					BtCuenta_DefaultButtonClick(Nothing, Nothing)
				Case "concepto"
					tvApuntes.ShowEditor(False)
					BtConcepto_DefaultButtonClick(Nothing, Nothing)
			End Select
		End If
	End Sub

	''' <summary>
	''' Enter on the new-item row prefills the current column from earlier lines: the last non-empty
	''' concept (with its id), the last non-zero document type, or the last non-empty document
	''' number.
	''' </summary>
	Private Sub gcApuntes_EnterPulsado() Handles gcApuntes.EnterPulsado
		Select Case gcApuntes.CurrentColumn.FieldName.ToLower
			Case "concepto"
				If tvApuntes.FocusedRowHandle = DataControlBase.NewItemRowHandle Then
					If gcApuntes.CurrentItem Is Nothing Then
						tvApuntes.AddNewRow(False)
					End If
					Dim ac As apuntes = gcApuntes.CurrentItem
					Dim ap As apuntes = ra.apuntes.LastOrDefault(Function(x) x.Concepto <> "")
					If ap IsNot Nothing Then
						ac.idConcepto = ap.idConcepto
						ac.Concepto = ap.Concepto
					End If
					gcApuntes.RefreshRow(tvApuntes.FocusedRowHandle)
				End If
			Case "tipodocumento"
				If tvApuntes.FocusedRowHandle = DataControlBase.NewItemRowHandle Then
					If gcApuntes.CurrentItem Is Nothing Then
						tvApuntes.AddNewRow(False)
					End If
					Dim ac As apuntes = gcApuntes.CurrentItem
					Dim ap As apuntes = ra.apuntes.LastOrDefault(Function(x) x.TipoDocumento <> 0)
					If ap IsNot Nothing Then
						ac.TipoDocumento = ap.TipoDocumento
					End If
					gcApuntes.RefreshRow(tvApuntes.FocusedRowHandle)
				End If
			Case "numerodocumento"
				If tvApuntes.FocusedRowHandle = DataControlBase.NewItemRowHandle Then
					If gcApuntes.CurrentItem Is Nothing Then
						tvApuntes.AddNewRow(False)
					End If
					Dim ac As apuntes = gcApuntes.CurrentItem
					Dim ap As apuntes = ra.apuntes.LastOrDefault(Function(x) NothingAVacio(x.NumeroDocumento) <> "")
					If ap IsNot Nothing Then
						ac.NumeroDocumento = ap.NumeroDocumento
					End If
					gcApuntes.RefreshRow(tvApuntes.FocusedRowHandle)
				End If
			Case "numerocuentatmp"
				If tvApuntes.FocusedRowHandle = DataControlBase.NewItemRowHandle Then
					If gcApuntes.CurrentItem Is Nothing Then
						tvApuntes.AddNewRow(False)
					End If
					Dim ac As apuntes = gcApuntes.CurrentItem
					' For the account column, the last line is used whatever its contents; the
					' description and linked account are then filled from the entry's year when
					' the number exists there.
					Dim ultimoApunte = ra.apuntes.LastOrDefault
					If ultimoApunte IsNot Nothing Then
						ac.NumeroCuentaTmp = ultimoApunte.NumeroCuentaTmp
						Dim cta As cuentas = bd.cuentas.FirstOrDefault(Function(x) x.NumeroCuenta = ac.NumeroCuentaTmp And x.idEjercicio = ra.idEjercicio)
						If cta IsNot Nothing Then
							ac.DescripcionCuentaTmp = cta.Denominacion
							ac.cuentas = cta
						End If
						gcApuntes.RefreshRow(tvApuntes.FocusedRowHandle)
					End If
				End If
		End Select
	End Sub

	''' <summary>
	''' On a failed save, builds a report of the added, deleted and modified entity counts. Only
	''' lines get details, with amounts in the current culture's currency format ("c2"). The report
	''' is logged with the original exception as inner exception, and any error while building it is
	''' logged instead.
	''' </summary>
	Private Sub ucDiario_ErrorGuardando(sender As Object, ex As Exception, OpcionGuardado As Integer) Handles Me.ErrorGuardando
		Try
			Dim addedObjects = bd.ObjectStateManager.GetObjectStateEntries(EntityState.Added)
			Dim deletedObjects = bd.ObjectStateManager.GetObjectStateEntries(EntityState.Deleted)
			Dim modifiedObjects = bd.ObjectStateManager.GetObjectStateEntries(EntityState.Modified)
			Dim s As String = "Entidades Añadidas: " & addedObjects.Count.ToString()
			For Each objItem In addedObjects
				Dim tp = objItem.Entity.GetType()
				If tp = GetType(apuntes) Then
					Dim ap As apuntes = objItem.Entity
					s &= vbCrLf & "    Nº Asiento " & ap.idAsiento.ToString & " Concepto " & ap.Concepto & " Debe " & ap.Debe.ToString("c2") & " Haber " & ap.Haber.ToString("c2")
				End If
			Next
			s &= vbCrLf & "Entidades Eliminadas: " & deletedObjects.Count.ToString()
			For Each objItem In deletedObjects
				Dim tp = objItem.Entity.GetType()
				If tp = GetType(apuntes) Then
					Dim ap As apuntes = objItem.Entity
					s &= vbCrLf & "    Nº Asiento " & ap.idAsiento.ToString & " Concepto " & ap.Concepto & " Debe " & ap.Debe.ToString("c2") & " Haber " & ap.Haber.ToString("c2") & " idApunte " & ap.idApunte.ToString
				End If
			Next
			s &= vbCrLf & "Entidades Modificadas: " & modifiedObjects.Count.ToString()
			For Each objItem In modifiedObjects
				Dim tp = objItem.Entity.GetType()
				If tp = GetType(apuntes) Then
					Dim ap As apuntes = objItem.Entity
					s &= vbCrLf & "    Nº Asiento " & ap.idAsiento.ToString & " Concepto " & ap.Concepto & " Debe " & ap.Debe.ToString("c2") & " Haber " & ap.Haber.ToString("c2") & " idApunte " & ap.idApunte.ToString
				End If
			Next
			Dim excepcion As New Exception(s, ex)
			ErrorNoControladoAp(Me, excepcion)
		Catch ex2 As Exception
			ErrorNoControladoAp(Me, ex2)
		End Try
	End Sub

	''' <summary>
	''' After a date is stored, the open year containing it is reassigned. If there is none, the
	''' latest open year is used and the date moves to its start, as when a new entry is created.
	''' </summary>
	Private Sub ucDiario_CampoActualizado(sender As Object, e As DataTransferEventArgs) Handles Me.CampoActualizado
		Dim pr As PropiedadesTS = sender.parent.propiedadests
		If pr IsNot Nothing Then
			Select Case pr.NombreCampo.ToLower
				Case "fecha"

					Dim ac As ejerciciosContables
					ac = bd.ejercicioscontables.FirstOrDefault(Function(x) ra.Fecha >= x.FechaInicio And ra.Fecha <= x.FechaFin And x.FechaCierre Is Nothing)
					If ac Is Nothing Then
						ac = (From x In bd.ejercicioscontables Where x.FechaCierre Is Nothing Order By x.FechaInicio Descending).First
						ra.Fecha = ac.FechaInicio
					End If
					ra.ejercicioscontables = ac
					ra.EjercicioTmp = ac.Descripcion
			End Select
		End If
	End Sub

#End Region

End Class
