' Lists receipts in a grid, loading rows of the ve_recibos view filtered by an effect-date range,
' an active-only switch and free search text. ObtieneRecibosAsync reads the filter controls and
' passes their values to ObtieneRecibos. It runs that query either on a background task with
' retries or in the foreground under a splash screen, then binds the result to the grid and
' DataContext. The action combo and function keys both route to ap_EjecutarAccion, which
' substitutes a receipt, sends SMS, exports selected rows to XML or fixed-width text, lists
' pending negative receipts, or unblocks billing. The field bd, set by ObtieneBD, is the context
' those queries and saves share.
Imports tsWPF
Imports System.Data.Objects.SqlClient
Imports DevExpress.Xpf.Editors
Imports System.Windows.Controls
Imports DevExpress.Xpf.Grid
Imports System.Windows
Imports bdGestionSeltefen
Imports System.Windows.Input
Imports DevExpress.Xpf.Bars
Imports tsl5.Utilidades
Imports System.Data.Objects
Imports System.Linq.Expressions
Imports System.Windows.Threading
Imports DevExpress.Xpf.Core
Imports Microsoft.Win32
Imports System.Windows.Controls.Button

Public Class ucRecibos
	Inherits tsUserControl

	''' <summary>
	''' Context created by ObtieneBD and used by ObtieneRecibos, ObtieneExtornosPendientes and every
	''' action that reads or saves receipts.
	''' </summary>
	Private bd As gestionseltefenEntities

	Public Overrides ReadOnly Property idRegistroAplicacionActual As String
		Get
			Return "Recibos"
		End Get
	End Property

	Public Overrides ReadOnly Property DescripcionRegistro As String
		Get
			Return "Recibos"
		End Get
	End Property

	Private ReadOnly Property IAplicacion_NombreTablaBase As String
		Get
			Return "recibos"
		End Get
	End Property

	Public Overrides ReadOnly Property NombreTablaBase As String
		Get
			Return "recibos"
		End Get
	End Property

	Public Overrides Sub EstableceDataContextSecundarios(Optional Background As Boolean = False)
	End Sub

	Public Overrides Sub EstableceTitulo()
		docPanel.Caption = "Recibos"
	End Sub

	Public Overrides Sub Cargado()
		' Default filter window starts two years before today; the end date is left open.
		teFechaInicio.EditValue = Now.Date.AddYears(-2)
		Dim t As Type = GetType(ve_recibos)
		gc.AgregaTodosCampos(t, False, True)
		HabilitarRefresco = True

		' The grid is registered as the selection source, so actions can read its current and
		' selected rows.
		Me.GridSeleccion = gc
	End Sub

	Private Sub Nuevo() Handles Me.BotonNuevoPulsado
		AbrirAp(New ucRecibo(Nothing, Nothing, Nothing), "")
	End Sub

	Public Overrides Function EstableceDCPrincipal(Optional Background As Boolean = False, Optional FuerzaNuevo As Boolean = False, Optional Refrescar As Boolean = False) As tsWPF.Comun.EstadosAplicacion
		Try

			' Reloads only for a background pass once the grid already holds data, or when a
			' refresh is forced. A first foreground call loads nothing here.
			If (Background AndAlso gc.ItemsSource IsNot Nothing) Or Refrescar Then
				ObtieneRecibosAsync(bd, Background)
			End If

			' The action list is built once, the first time the container's combo is still empty.
			If ContenedorAplicacion.cbAcciones.ItemsSource Is Nothing Then
				Dim lst As New List(Of Accion)

				' Substitution (action 1) is offered only when bdga.id matches one of these three
				' values, compared in lower case. Otherwise the list starts at action 2.
				If gestionseltefenEntities.bdga.id.ToLower = "sabado" Or gestionseltefenEntities.bdga.id.ToLower = "desarrollo" Or gestionseltefenEntities.bdga.id.ToLower = "producción" Then
					lst.Add(New Accion With {.idAccion = 1, .Descripcion = "SUSTITUYE EL RECIBO SELECCIONADO (F9)"})
				End If
				lst.Add(New Accion With {.idAccion = 2, .Descripcion = "ENVIA SMS SELECCIONADOS"})
				lst.Add(New Accion With {.idAccion = 3, .Descripcion = "ENVIA SMS EVITANDO MÓVILES DUPLICADOS (F10)"})
				lst.Add(New Accion With {.idAccion = 4, .Descripcion = "EXPORTA RECIBOS SELECCIONADOS A XML (F11)"})
				lst.Add(New Accion With {.idAccion = 6, .Descripcion = "EXPORTA RECIBOS SELECCIONADOS FORMATO TXT"})
				lst.Add(New Accion With {.idAccion = 5, .Descripcion = "SELECCIONA EXTORNOS PENDIENTES (F12)"})
				lst.Add(New Accion With {.idAccion = 7, .Descripcion = "DESBLOQUEA RECIBOS BLOQUEADOS"})
				ContenedorAplicacion.cbAcciones.ItemsSource = lst
				' The first entry becomes the default action, which is 1 or 2 depending on the
				' check above.
				ContenedorAplicacion.beAcciones.EditValue = lst.First.idAccion
			End If
		Catch ex As Exception
			If DXSplashScreen.IsActive Then DXSplashScreen.Close()
			DXMessageBox.Show(ex.Message, "Error")
		End Try

		' Returns 3 whatever happened above, including after an error was shown.
		Return 3
	End Function

	''' <summary>
	''' With Alt held or for F10, WPF reports Key.System and the real key in SystemKey, so those
	''' cases are read from SystemKey and marked handled. A plain F10 does nothing.
	''' </summary>
	Private Sub uc_TeclaFuncionPulsada(sender As Object, e As KeyEventArgs) Handles Me.TeclaFuncionPulsada
		Select Case e.Key
			Case Key.F9
				ValidaControlObjetoActual()
				ap_EjecutarAccion(Nothing, Nothing, 1)
			Case Key.F11
				ValidaControlObjetoActual()
				ap_EjecutarAccion(Nothing, Nothing, 4)
			Case Key.F12
				ValidaControlObjetoActual()
				ap_EjecutarAccion(Nothing, Nothing, 5)
			Case Key.System
				Select Case e.SystemKey
					Case Key.F10
						ValidaControlObjetoActual()
						ap_EjecutarAccion(Nothing, Nothing, 3)
						e.Handled = True
					Case Key.F11
						ValidaControlObjetoActual()
						ap_EjecutarAccion(Nothing, Nothing, 4)
						e.Handled = True
					Case Key.F12
						ValidaControlObjetoActual()
						ap_EjecutarAccion(Nothing, Nothing, 5)
						e.Handled = True
				End Select

			Case Key.F10

		End Select
	End Sub

	Public Overrides Function ObtieneBD() As Object
		' Each call replaces the shared context with a fresh one.
		bd = gestionseltefenEntities.NuevoContexto(False, False, True, Nothing, True, Nothing)
		Return bd
	End Function

	Public Overrides Function ObtienePermisos() As tsWPF.Permisos
		Dim p As tsWPF.Permisos = bdGestionSeltefen.Utilidades.ObtienePermisos(bd, "AP.SEG-GENERALES", bdGestionSeltefen.Utilidades.dsc.idUsuario)
		' Rights come from AP.SEG-GENERALES, but modify and delete are always turned off for this
		' list.
		p.Modificar = False
		p.Eliminar = False
		Return p
	End Function

	Sub New()
		InitializeComponent()

	End Sub

	''' <summary>
	''' Clicking a linked cell opens the detail screen for the current row, either the receipt by
	''' idRecibo or the policy by idPoliza.
	''' </summary>
	Private Sub ap_Enlazar(Celda As EditGridCellData, Defecto As Boolean) Handles Me.Enlazar
		Dim r As ve_recibos = gc.CurrentItem
		Select Case Celda.Column.FieldName.ToLower
			Case "codigorecibo"
				Dim idr As Integer = r.idRecibo
				Dim p As New ucRecibo(Nothing, Nothing, Nothing)
				AbrirAp(New ucRecibo(idr, Nothing, Nothing), "")
			Case "numeropoliza"
				Dim idp As Integer = r.idPoliza
				AbrirAp(New ucPolizaSG(idp, Nothing, Nothing), "")
		End Select
	End Sub

	Public Function ObtieneRecibos(ByRef Background As Boolean, FechaInicio As Date?, FechaFin As Date?, Todos As Boolean, TextoBusqueda As String) As List(Of ve_recibos)
		Dim lRecibos As List(Of ve_recibos) = Nothing
		Dim qRecibos As IQueryable(Of recibos) = Nothing
		Dim intentos As Integer = 0
		' In the foreground, the first failure is rethrown. In the background, intentos counts
		' failures and the query is retried: failures 1 to 3 loop again and the fourth throws, so
		' there are at most four attempts.
		While True
			Try
				If Todos Then
					qRecibos = bd.recibos.AsQueryable
				Else
					Dim hoy As Date = Now.Date
					qRecibos = bd.recibos.Where(Function(x) x.FechaBaja Is Nothing AndAlso x.FechaVencimiento >= hoy)
				End If

				' Both date bounds are inclusive on FechaEfecto and can be applied independently.
				If FechaInicio.HasValue Then qRecibos = qRecibos.Where(Function(x) x.FechaEfecto >= FechaInicio)
				If FechaFin.HasValue Then qRecibos = qRecibos.Where(Function(x) x.FechaEfecto <= FechaFin)

				Dim CamposBusqueda As String = ""
				Dim vCriterios() As Object = Nothing
				' An empty search leaves CamposBusqueda empty and vCriterios Nothing, so only the
				' filters above apply. Otherwise the words are matched, joined with "and", against
				' the amount and text columns listed.
				If TextoBusqueda <> "" Then
					Dim ColumnasDinero As String() = {"TotalRecibo"}
					Dim ColumnasTexto As String() = {"Tomador", "NumeroPoliza", "Matricula", "CodigoRecibo", "CIFTomador"}
					CamposBusqueda = tsWPF.Utilidades.Varias.GeneraExpresionBusqueda(TextoBusqueda, Nothing, ColumnasDinero, ColumnasTexto, Nothing, vCriterios, Nothing, "and")
				End If
				lRecibos = bd.Obtiene_ve_recibos(qRecibos, CamposBusqueda, vCriterios)
			Catch ex As Exception
				If Not Background Then Throw New Exception(ex.Message, ex)
				intentos += 1
				If intentos > 3 Then Throw New Exception(ex.Message, ex)
				Continue While
			End Try
			Exit While
		End While
		Return lRecibos
	End Function

	Public Sub ObtieneExtornosPendientes()
		' The grid filter is cleared so the user's column filter cannot hide any of the results.
		gc.FilterString = String.Empty

		gc.RefreshData()
		Dim r As List(Of ve_recibos) = Nothing
		Dim qr As IQueryable(Of recibos) = Nothing
		Dim TIPP As Integer = bd.enumeraciones.First(Function(x) x.Codigo = "TIPP.CIA").idEnumeracion
		Dim TIPPFAE As Integer = bd.enumeraciones.First(Function(x) x.Codigo = "TIPP.FAE").idEnumeracion
		Dim idSust As Integer = bd.enumeraciones.First(Function(x) x.Codigo = "CABA.SUST").idEnumeracion
		Dim desde As Date = New Date(2017, 1, 1)
		' Selects negative-total receipts with an effect date after the fixed start, no payment
		' date and no liquidacionescompaniasrecibos rows. Their payment type must be neither
		' TIPP.CIA nor TIPP.FAE, and they must not have been dropped with cause CABA.SUST.
		qr = bd.recibos.Where(Function(x) x.FechaEfecto > desde AndAlso x.TotalRecibo < 0 AndAlso x.FechaPago.HasValue = False AndAlso x.liquidacionescompaniasrecibos.Any = False AndAlso x.idTipoPago <> TIPPFAE AndAlso x.idTipoPago <> TIPP AndAlso (x.idCausaBaja.HasValue = False OrElse x.idCausaBaja.Value <> idSust))
		r = bd.Obtiene_ve_recibos(qr, "", Nothing)
		gc.ItemsSource = r
		DataContext = r
	End Sub

	Private Sub BtBuscar_Click(sender As Object, e As RoutedEventArgs)
		ObtieneRecibosAsync(bd, False)
	End Sub

	Private Sub cbIncluirTodos_Cambiado(sender As Object, e As RoutedEventArgs)
		' When "include all" is ticked with no start date, the default window is restored, from
		' two years ago to today.
		If cbIncluirTodos.IsChecked Then
			If teFechaInicio.EditValue Is Nothing Then
				teFechaInicio.EditValue = Now.Date.AddYears(-2)
				teFechaFin.EditValue = Now.Date
			End If
		End If
	End Sub

	Private Sub ap_EjecutarAccion(sender As Object, e As ItemClickEventArgs, idAccion As Integer) Handles Me.EjecutarAccion
		Try
			Select Case idAccion
				Case 1
					If gc.CurrentItem IsNot Nothing Then
						Dim r As ve_recibos = gc.CurrentItem
						Dim r2 As recibos = bd.recibos.First(Function(x) x.idRecibo = r.idRecibo)
						Dim TipoPagoBanco As Integer = bd.enumeraciones.First(Function(x) x.Codigo = "TIPP.BA").idEnumeracion
						' Substitution is refused for bank-paid receipts not yet returned, for
						' unbilled or dropped ones, and for non-bank receipts that already have a
						' payment date.
						Dim bloquear As Boolean? = (r2.idTipoPago = TipoPagoBanco And r2.FechaDevolucionBanco Is Nothing) Or (r2.FechaFacturacion Is Nothing Or r2.idCausaBaja IsNot Nothing) Or (r2.idTipoPago <> TipoPagoBanco And r2.FechaPago IsNot Nothing)
						If bloquear Then
							DXMessageBox.Show("No se puede sustituir un recibo no facturado o que tenga fecha de baja, o que sea de tipo de pago banco y no esté devuelto, o que no sea tipo de pago banco y tenga fecha de pago", "atención")
						Else
							Dim tp As New dxwTiposPago(bd)
							If tp.ShowDialog Then
								Dim r3 As recibos = bd.recibos.First(Function(x) x.idRecibo = r.idRecibo)
								' Marking the loaded entity as Added makes SaveChanges insert it
								' as a new row carrying all copied values, while the original row
								' stays in the database.
								bd.ObjectStateManager.ChangeObjectState(r3, EntityState.Added)
								Dim Letra As String = r3.CodigoRecibo.Substring(r3.CodigoRecibo.Length - 1, 1)
								' The number suffix is advanced. If CodigoRecibo ends in a digit,
								' "A" is appended, so "12/345" gives NumeroRecibo "345A". If it
								' ends in a letter, that letter is moved one forward, as A to B.
								If Not "01234567890".Contains(Letra) Then
									r3.NumeroRecibo = r3.CodigoRecibo.Split("/")(1).Substring(0, r3.NumeroRecibo.Length - 1) & Chr(Asc(Letra) + 1)
								Else
									r3.NumeroRecibo = r3.CodigoRecibo.Split("/")(1) + "A"
								End If
								' Drop, remittance, bank return, payment and print data are
								' cleared so the copy starts as a pending receipt with the payment
								' type chosen in the dialog.
								r3.FechaBaja = Nothing
								r3.idCausaBaja = Nothing
								r3.idRemesa = Nothing
								r3.FechaDevolucionBanco = Nothing
								r3.idCausaDevolucion = Nothing
								r3.FechaPago = Nothing
								r3.FechaImpresionTalon = Nothing
								r3.CodigoRecibo = r3.CodigoRecibo.Split("/")(0) + "/" + r3.NumeroRecibo
								r3.idTipoPago = tp.idTipoPago
								bd.SaveChanges()
								'Cambiamos la causa de la baja del recibo sustituido por sustitución cabecera
								Dim rSustituido As recibos = bd.recibos.First(Function(x) x.idRecibo = r.idRecibo)
								rSustituido.idCausaBaja = bd.enumeraciones.First(Function(x) x.Codigo = "CABA.SUST").idEnumeracion
								rSustituido.FechaBaja = Now

								bd.SaveChanges()
								AbrirAp(New ucRecibo(r3.idRecibo, Nothing, Nothing), "")
							End If
						End If
					End If
				Case 2, 3

					Dim elementos As List(Of ve_recibos) = gc.ElementosSeleccionados.Cast(Of ve_recibos).ToList

					If elementos.Count = 0 Then
						DXMessageBox.Show("Antes debe seleccionar los recibos a los que enviar el mensaje.", "Atención")
					Else
						' The second argument is True only for action 3.
						Comun.EnvioMensajes(elementos, idAccion = 3)
					End If


				Case 4
					Dim elementos As List(Of ve_recibos) = gc.ElementosSeleccionados.Cast(Of ve_recibos).ToList

					If elementos.Count = 0 Then
						DXMessageBox.Show("Antes debe seleccionar los recibos a exportar.", "Atención")
					Else
						Dim sfd As New SaveFileDialog
						sfd.Filter = "Fichero XML (*.xml|*.xml"
						sfd.DefaultExt = ".xml"
						If sfd.ShowDialog Then
							' Each selected row is wrapped in a DatosRecibosExportacion before the
							' whole list is serialized to the chosen file.
							Dim lDatos As List(Of DatosRecibosExportacion) = (From x In elementos Select New DatosRecibosExportacion(x)).ToList
							Serializar(lDatos, sfd.FileName, False)
						End If
					End If
				Case 5
					ObtieneExtornosPendientes()

				Case 6
					Dim elementos As List(Of ve_recibos) = gc.ElementosSeleccionados.Cast(Of ve_recibos).ToList

					If elementos.Count = 0 Then
						DXMessageBox.Show("Antes debe seleccionar los recibos a exportar.", "Atención")
					Else
						Dim sfd As New SaveFileDialog
						sfd.Filter = "Fichero TXT (*.txt|*.txt"
						sfd.DefaultExt = ".txt"
						If sfd.ShowDialog Then
							Dim tw As IO.TextWriter = New IO.StreamWriter(sfd.FileName)
							' Each line is fixed width, 130 characters when no field overflows. It
							' holds the policy number padded to 21, the effect date, the part of
							' CodigoRecibo after "/" padded to 21, the due date, then six
							' 12-character amounts.
							For Each r As ve_recibos In elementos
								Dim linea As String = ""
								linea = r.NumeroPoliza.PadRight(21, " ")
								linea &= r.FechaEfecto.ToString("yyyyMMdd")
								linea &= r.CodigoRecibo.Split("/")(1).PadRight(21)
								linea &= r.FechaVencimiento.ToString("yyyyMMdd")
								' Amounts are written in cents, rounded half away from zero and
								' right-aligned in 12 characters, so 123.455 becomes "
								' 12346". A missing surcharge or commission counts 0; the rest must be present.
								linea &= Math.Round((r.PrimaNeta.Value + r.BonificacionORecargo.GetValueOrDefault) * 100, 0, MidpointRounding.AwayFromZero).ToString.PadLeft(12, " ")
								linea &= Math.Round((r.Consorcio.Value) * 100, 0, MidpointRounding.AwayFromZero).ToString.PadLeft(12, " ")
								linea &= Math.Round((r.Impuesto.Value) * 100, 0, MidpointRounding.AwayFromZero).ToString.PadLeft(12, " ")
								linea &= Math.Round((r.TotalRecibo.Value) * 100, 0, MidpointRounding.AwayFromZero).ToString.PadLeft(12, " ")
								linea &= Math.Round((r.TotalRecibo.Value - r.TotalComision.GetValueOrDefault) * 100, 0, MidpointRounding.AwayFromZero).ToString.PadLeft(12, " ")
								linea &= Math.Round((r.ComisionAgente.GetValueOrDefault) * 100, 0, MidpointRounding.AwayFromZero).ToString.PadLeft(12, " ")
								tw.WriteLine(linea)
							Next
							tw.Close()

						End If
					End If
				Case 7
					Dim elementos As List(Of ve_recibos) = gc.ElementosSeleccionados.Cast(Of ve_recibos).ToList

					If elementos.Count = 0 Then
						DXMessageBox.Show("Antes debe seleccionar los recibos a desbloquear.", "Atención")
					Else
						' The whole batch is refused if any selected receipt is not blocked, so
						' nothing is changed partway.
						If elementos.Any(Function(x) Not x.BloquearFacturacion) Then
							DXMessageBox.Show("Ha seleccionado algún recibo que no está bloqueado.", "Atención")
						Else
							If Not DXSplashScreen.IsActive Then DXSplashScreen.Show(Of SplashScreenJalberen)(WindowStartupLocation.CenterScreen, Nothing, SplashScreenClosingMode.Default)
							DXSplashScreen.SetState("Desbloqueando Recibos ...")
							For Each r As ve_recibos In elementos
								Dim rcb As recibos = bd.recibos.FirstOrDefault(Function(x) x.idRecibo = r.idRecibo)
								rcb.BloquearFacturacion = False
							Next
							' All flags are saved in one SaveChanges, and the grid is then
							' reloaded in the foreground.
							bd.SaveChanges()
							DXSplashScreen.Close()
							ObtieneRecibosAsync(bd, False)
						End If
					End If

			End Select

		Catch ex As Exception
			' Any failure in an action is logged through ErrorNoControladoAp and shown. Changes
			' already saved are not undone.
			ErrorNoControladoAp(Me, ex)
			DXMessageBox.Show("Error " & ex.Message, "Error")
		End Try

	End Sub

	Async Sub ObtieneRecibosAsync(bd As gestionseltefenEntities, Background As Boolean)
		Try
			bd = gestionseltefenEntities.NuevoContexto(False, False, True, Nothing, True, Nothing)
			Dim RecibosResultado As List(Of ve_recibos) = New List(Of ve_recibos)
			Dim FechaInicio As Nullable(Of DateTime) = Nothing
			Dim FechaFin As Nullable(Of DateTime) = Nothing
			' All filter values are read from the controls on the UI thread before any work runs,
			' because the background task must not touch WPF controls.
			If teFechaInicio.EditValue IsNot Nothing Then FechaInicio = teFechaInicio.EditValue
			If teFechaFin.EditValue IsNot Nothing Then FechaFin = teFechaFin.EditValue
			Dim Todos As Boolean? = cbIncluirTodos.IsChecked
			Dim TextoBusqueda As String = teBusqueda.Text.Trim
			' A background load disables the container until Finally re-enables it. A foreground
			' load shows the splash screen and runs the query synchronously.
			If Background Then
				ContenedorAplicacion.IsEnabled = False
				Await Task.Run(Sub() RecibosResultado = ObtieneRecibos(Background, FechaInicio, FechaFin, Todos, TextoBusqueda))
			Else
				If Not DXSplashScreen.IsActive Then DXSplashScreen.Show(Of SplashScreenJalberen)(WindowStartupLocation.CenterScreen, Nothing, SplashScreenClosingMode.Default)
				DXSplashScreen.SetState("Buscando Recibos ...")
				RecibosResultado = ObtieneRecibos(Background, FechaInicio, FechaFin, Todos, TextoBusqueda)
			End If
			' A successful load replaces both the grid source and DataContext. On error, the
			' previous rows remain.
			gc.ItemsSource = RecibosResultado
			DataContext = RecibosResultado
		Catch ex As Exception
			If DXSplashScreen.IsActive Then DXSplashScreen.Close()
			DXMessageBox.Show(ex.Message, "Error")
		Finally
			' Runs on every path, so the container is re-enabled and the splash closed even after
			' an error.
			ContenedorAplicacion.IsEnabled = True
			If DXSplashScreen.IsActive Then DXSplashScreen.Close()
		End Try
	End Sub

End Class
