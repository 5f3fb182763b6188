' Shows a searchable grid of insurance policies from the vf_polizasextendidas view and launches
' related screens, reports and exports from it. When OtrosParametros carries an OPAR value, the
' control runs as a fixed listing: ObtienePolizas hands off to ObtienePolizasListado and the
' advanced filters are hidden. Otherwise ObtienePolizasAsync reads the filter controls on the UI
' thread and passes them to ObtienePolizas, which queries the database and puts the list in the
' grid. The shared bd field is replaced by ObtieneBD and again on each ObtienePolizas call, so
' later actions use the most recent context. Actions come from the action combo or from function
' keys, and both routes go through UC_EjecutarAccion.
Imports System.Data.Objects
Imports System.ComponentModel
Imports System.Windows
Imports System.Windows.Input
Imports System.Text.RegularExpressions
Imports System.Linq.Dynamic
Imports DevExpress.Xpf.Grid
Imports DevExpress.Xpf.Docking
Imports tsWPF.Rutinas
Imports bdGestionSeltefen
Imports DevExpress.Utils.Extensions
Imports tsl5.Utilidades
Imports tsWPF
Imports System.IO
Imports DevExpress.Xpf.Core
Imports DevExpress.Xpf.Editors
Imports DevExpress.Office.Model

Public Class ucPolizasSG
	Inherits tsUserControl

#Region "PROPIEDADES"
	Private bd As gestionseltefenEntities

	Private EsListado As Boolean

	''' <summary>
	''' Field names passed to GeneraExpresionBusqueda as the numeric and text columns that free-text
	''' search runs against.
	''' </summary>
	Dim _CamposBusquedaNumericos() As String = {"idPoliza"}
	Dim _CamposBusquedaAlfabeticos() As String = {"Tomador", "NumeroPoliza", "Matricula", "CIFTomador"}

	Public Sub New()
		InitializeComponent()

	End Sub

	Public Overrides ReadOnly Property idRegistroAplicacionActual As String
		Get
			' Appends the lower-cased OPAR value, so each listing variant gets its own
			' registration id, separate from the plain grid.
			Return "polizassg" & Ttagi(OtrosParametros, "OPAR", "|").ToLower
		End Get
	End Property

	Public Overrides ReadOnly Property DescripcionRegistro As String
		Get
			Return "Pólizas S.G."
		End Get
	End Property

	Public Overrides ReadOnly Property NombreTablaBase As String
		Get
			Return "polizassg"
		End Get
	End Property

	Public Overrides Sub EstableceDataContextSecundarios(Optional Background As Boolean = False)
	End Sub

	Public Overrides Sub EstableceTitulo()
		' With no docking panel the control is hosted in a window, which is used as a picker, so
		' the window title is set instead.
		If docpanel IsNot Nothing Then
			Select Case Ttagi(OtrosParametros, "OPAR", "|").ToLower
				Case "listadoofertacaser201912"
					DirectCast(docpanel, BaseLayoutItem).Caption = "LISTADO PARA PROMOCION CASER 2019 - 12"
				Case Else
					DirectCast(docpanel, BaseLayoutItem).Caption = "Pólizas"
			End Select
		Else
			Dim win As Window = Window.GetWindow(Me)
			win.Title = "Seleccione Póliza"
		End If
	End Sub

	Public Overrides Sub Cargado()
		' Columns are built from the vf_polizasextendidas type before the tomador-specific columns
		' below are hidden.
		GridSeleccion = gc
		AgregaTodosCampos(gc, GetType(vf_polizasextendidas), False, True)
		HabilitarRefresco = False

		If EsListado Then FiltrosAvanzados.Visibility = Windows.Visibility.Collapsed

		' The tomador contact, birth date, age and IBAN columns stay visible only for the one
		' listing key that EstableceTitulo also checks.
		If Ttagi(OtrosParametros, "OPAR", "|").ToLower <> "listadoofertacaser201912" Then
			gcCpoTom.Visible = False
			gcDirTom.Visible = False
			gcProTom.Visible = False
			gcPobTom.Visible = False
			gcFNTom.Visible = False
			gcIBAN.Visible = False
			gcEdadTom.Visible = False
		End If

	End Sub

	Private Sub Nuevo() Handles Me.BotonNuevoPulsado
		AbrirAp(New ucPolizaSG(Nothing, Nothing, Nothing), "")
	End Sub

	Public Overrides Function EstableceDCPrincipal(Optional Background As Boolean = False, Optional FuerzaNuevo As Boolean = False, Optional Refrescar As Boolean = False) As tsWPF.Comun.EstadosAplicacion
		Try
			' Any non-empty OPAR switches to listing mode, which ObtienePolizas and Cargado both
			' read.
			EsListado = Ttagi(OtrosParametros, "OPAR", "|") <> ""

			' And/AndAlso bind tighter than Or, so this loads when the grid already has data
			' during a background call, or on Refrescar, or always in listing mode.
			If Background AndAlso gc.ItemsSource IsNot Nothing Or Refrescar Or EsListado Then ObtienePolizasAsync(Background, Nothing, Nothing, Nothing)

			' The action list is built once, and only outside listing mode. The first action added
			' becomes the preselected one.
			If ContenedorAplicacion.cbAcciones.ItemsSource Is Nothing AndAlso Not EsListado Then
				Dim lstAcciones As New List(Of tsWPF.Accion)

				' Action 3 is offered only when the connection id is one of these three names.
				If gestionseltefenEntities.bdga.id.ToLower = "sabado" Or gestionseltefenEntities.bdga.id.ToLower = "desarrollo" Or gestionseltefenEntities.bdga.id.ToLower = "producción" Then
					lstAcciones.Add(New tsWPF.Accion With {.idAccion = 3, .Descripcion = "AÑADIR NUEVO SUPLEMENTO PÓLIZA SELECCIONADA"})
				End If
				' Actions 1 and 2 depend on the accounting permission, not on the permission that
				' ObtienePermisos uses for this screen.
				Dim permisos As tsWPF.Permisos = bdGestionSeltefen.Utilidades.ObtienePermisos(bd, "AP.CONTABILIDAD", bdGestionSeltefen.Utilidades.dsc.idUsuario)
				If permisos.Consultar Then
					lstAcciones.Add(New tsWPF.Accion With {.idAccion = 1, .Descripcion = "GENERAR EXCEL PARA CONSEJO"})
					lstAcciones.Add(New tsWPF.Accion With {.idAccion = 2, .Descripcion = "PÓLIZAS SIN RECIBOS"})
				End If

				lstAcciones.Add(New tsWPF.Accion With {.idAccion = 4, .Descripcion = "IMPRIMIR ETIQUETAS PÓLIZAS SELECCIONADAS"})
				lstAcciones.Add(New tsWPF.Accion With {.idAccion = 5, .Descripcion = "MOSTRAR PÓLIZAS CON DOCUMENTACIÓN PENDIENTE DE SUBIR"})
				lstAcciones.Add(New tsWPF.Accion With {.idAccion = 6, .Descripcion = "EXCEL DE PÓLIZAS (RAMOS PYMES) EN VIGOR DE COOPERATIVAS"})
				ContenedorAplicacion.cbAcciones.ItemsSource = lstAcciones
				If lstAcciones.Count > 0 Then ContenedorAplicacion.beAcciones.EditValue = lstAcciones.First.idAccion
			End If

		Catch ex As System.Exception
			ErrorNoControladoAp(Me, ex)
			If DXSplashScreen.IsActive Then DXSplashScreen.Close()
			DXMessageBox.Show(ex.Message, "Error")
		End Try

		Return tsWPF.Comun.EstadosAplicacion.Editando
	End Function

	Private Sub uc_TeclaFuncionPulsada(sender As Object, e As KeyEventArgs) Handles Me.TeclaFuncionPulsada

		' Each key maps to an action id: F9→3, F11→2, F12→4. The current editor is validated first
		' so that pending input is committed.
		Select Case e.Key
			Case Key.F9
				ValidaControlObjetoActual()
				UC_EjecutarAccion(Nothing, Nothing, 3)
			Case Key.F11
				ValidaControlObjetoActual()
				UC_EjecutarAccion(Nothing, Nothing, 2)
			Case Key.F12
				ValidaControlObjetoActual()
				UC_EjecutarAccion(Nothing, Nothing, 4)

			' WPF reports F10 and Alt combinations as Key.System, with the real key in SystemKey.
			' This branch is the only route to action 1 and marks the event handled.
			Case Key.System
				Select Case e.SystemKey
					Case Key.F10
						ValidaControlObjetoActual()
						UC_EjecutarAccion(Nothing, Nothing, 1)
						e.Handled = True
					Case Key.F11
						ValidaControlObjetoActual()
						UC_EjecutarAccion(Nothing, Nothing, 2)
						e.Handled = True

					Case Key.F12
						ValidaControlObjetoActual()
						UC_EjecutarAccion(Nothing, Nothing, 4)
						e.Handled = True
				End Select

			Case Key.F10

		End Select

	End Sub
#End Region

	Public Overrides Function ObtieneBD() As Object
		' Replaces the shared context. The permission lookups and the actions use whichever
		' context was assigned last.
		bd = gestionseltefenEntities.NuevoContexto(False, False, True, Nothing, True, Nothing)
		Return bd
	End Function

	Public Overrides Function ObtienePermisos() As tsWPF.Permisos
		Dim permisos = bdGestionSeltefen.Utilidades.ObtienePermisos(bd, "AP.SEG-GENERALES", bdGestionSeltefen.Utilidades.dsc.idUsuario)
		' Deletion is always switched off, whatever the general-insurance permission allows.
		permisos.Eliminar = False
		Return permisos
	End Function

	Public Function ObtienePolizas(BackGround As Boolean, FechaInicio As Date?, FechaFin As Date?, Todos As Boolean, IncluirNoAceptados As Boolean, PendientesDocumentacion As Boolean, PendientesRevision As Boolean, SuplementosPendientesRevision As Boolean, SoloSinRecibosVigentes As Boolean, TextoBusqueda As String, ModoOr As Boolean, Optional idRamo As Integer? = Nothing, Optional idTipoDocumento As Integer? = Nothing, Optional idCia As Integer? = Nothing) As List(Of vf_polizasextendidas)

		' A new context is created on every query. The retry loop jumps to seguir, which comes
		' after this line, so retries reuse the same context.
		bd = gestionseltefenEntities.NuevoContexto(False, False, True, Nothing, True, Nothing)
		Dim ListaPolizas As List(Of vf_polizasextendidas) = Nothing
		Dim IntentosFallidos As Integer = 0

seguir:
		Try

			Dim Consulta As IQueryable(Of vf_polizasextendidas) = Nothing

			' Listing mode skips every filter argument. The zero-result fallback further down is
			' inside the Else branch, so it never applies here.
			If EsListado Then
				ListaPolizas = ObtienePolizasListado()
			Else

				'------------------------------------------------------------
				'Duración U
				Dim idDuracionU As Integer = bd.enumeraciones.First(Function(x) x.Codigo = "DUR.U").idEnumeracion

				'------------------------------------------------------------
				'Compruebo si la búsqueda es por números
				Dim EsBusquedaPorNumeros As Boolean = False
				' Text with at least one digit and no spaces counts as a number search. For
				' example "12345" or "AB-12" qualifies, but "Ana 12" does not.
				If TextoBusqueda.Trim <> "" AndAlso Regex.IsMatch(TextoBusqueda.Trim, "\d") AndAlso Not TextoBusqueda.Contains(" ") Then
					EsBusquedaPorNumeros = True
				End If

reseguir:
				If EsBusquedaPorNumeros Then

					'---------------------------------------------------
					'Búsqueda por el id de la póliza
					Dim numInt As Integer
					' "12345" parses, so the match is on idPoliza 12345 or on that exact policy
					' number. "AB-12" does not parse and matches only the exact policy number.
					If Integer.TryParse(TextoBusqueda, numInt) Then
						ListaPolizas = (From x In bd.vf_polizasextendidas Where x.idPoliza = numInt OrElse x.NumeroPoliza = TextoBusqueda).ToList
					Else
						ListaPolizas = (From x In bd.vf_polizasextendidas Where x.NumeroPoliza = TextoBusqueda).ToList
					End If

					'---------------------------------------------------
					'Si no he encontrado nada, busco por parte del número de póliza
					If ListaPolizas.Count = 0 Then
						' With no exact hit, any policy number that contains the text is accepted.
						ListaPolizas = (From x In bd.vf_polizasextendidas Where x.NumeroPoliza.Contains(TextoBusqueda)).ToList
					End If

					'---------------------------------------------------
					'Si me ha devuelto más de una, solo nos quedaremos con las que no tengan fecha de baja
					If ListaPolizas.Count > 1 And Not Todos Then
						' Cancelled policies are dropped only when at least one active policy
						' remains, so a search that finds only cancelled policies still shows
						' them.
						If (ListaPolizas.Any(Function(x) x.FechaBaja Is Nothing)) Then ListaPolizas = ListaPolizas.Where(Function(x) x.FechaBaja Is Nothing).ToList
					End If


				Else

					' The general search builds one query, and everything up to the ordering runs
					' in the database.
					Consulta = bd.vf_polizasextendidas.AsQueryable

					'----------------------------------------------------------------
					'Añado los filtros
					If Not Todos Then
						Dim hoy = Today.AddYears(-1)

						' Removes cancelled policies, rejected supplements, and policies of
						' duration DUR.U whose expiry date is more than a year old. With today as
						' the reference, an expiry 13 months back is removed and one 11 months
						' back is kept.
						Consulta = Consulta.Where(Function(x) x.FechaBaja Is Nothing AndAlso Not (x.idDuracion = idDuracionU And x.FechaVencimiento < hoy) AndAlso x.RechazoSuplemento = False)
					End If

					If Not IncluirNoAceptados Then
						' A policy counts as accepted if it has a budget acceptance date or a
						' non-empty policy number.
						Consulta = Consulta.Where(Function(x) x.FechaAceptacionPresupuesto.HasValue Or (x.NumeroPoliza IsNot Nothing AndAlso x.NumeroPoliza <> ""))
					End If


					If TextoBusqueda.Trim <> "" Then
						Dim TextoCompleto(0) As Object
						Dim ModoBusqueda = "and"
						If ModoOr Then ModoBusqueda = "or"
						Dim Expresion As String = Nothing
						Expresion = tsWPF.Utilidades.Varias.GeneraExpresionBusqueda(TextoBusqueda, _CamposBusquedaNumericos, Nothing, _CamposBusquedaAlfabeticos, Nothing, TextoCompleto, Nothing, ModoBusqueda)
						' The Dynamic LINQ expression text is applied with TextoCompleto as its
						' parameter array. ModoOr chooses whether the words are joined with "or"
						' or "and".
						Consulta = Consulta.Where(Expresion, TextoCompleto)
						If Not Todos Then Consulta = Consulta.Where(Function(x) x.FechaBaja Is Nothing)
					End If

					If FechaInicio IsNot Nothing Then
						Dim fe = FechaInicio.Value
						' Both date bounds are inclusive and apply to FechaAlta.
						Consulta = Consulta.Where(Function(x) x.FechaAlta >= fe)
					End If

					If FechaFin IsNot Nothing Then
						Dim fe = FechaFin.Value
						Consulta = Consulta.Where(Function(x) x.FechaAlta <= fe)
					End If

					If idRamo IsNot Nothing Then Consulta = Consulta.Where(Function(x) x.idRamo = idRamo.Value)

					If idCia IsNot Nothing Then Consulta = Consulta.Where(Function(x) x.idCompania = idCia.Value)

					' The results are loaded into memory here, newest FechaAlta first and then by
					' idPoliza descending. The filters after this line run in memory on that list.
					ListaPolizas = Consulta.OrderByDescending(Function(x) x.FechaAlta).ThenByDescending(Function(x) x.idPoliza).ToList

					' Keeps policies that lack an uploaded file (idFichero set) for the given
					' document type. The id list is made distinct with GroupBy before the
					' in-memory exclusion.
					If idTipoDocumento IsNot Nothing Then

						'-------------------------------------------------------------------------------------------------------
						'-------------------------------------------------------------------------------------------------------
						'Ahora filtro por que no tengan el tipo de documento aportado

						'-------------------------------------------------------------------------------------------------------
						'Obtengo los ids de las pólizas susceptible de pertenecer a la lista, ya que tienen el tipo de documento
						Dim idsPolizas = (From x As documentospolizassg In bd.documentospolizassg Where x.idFichero IsNot Nothing And x.documentosasolicitar.idTipo = idTipoDocumento Select x.idPoliza).GroupBy(Function(x) x).Select(Function(x) x.FirstOrDefault).ToList

						ListaPolizas = ListaPolizas.Where(Function(x As vf_polizasextendidas)

															  Return Not idsPolizas.Contains(x.idPoliza)

														  End Function).ToList


					End If

					'-------------------------------------------------------------------------------------------------------
					'Filtro por las PENDIENTES DE DOCUMENTACIÓN
					If PendientesDocumentacion Then
						' The pending-upload and pending-check filters use counters that come with
						' the view rows.
						ListaPolizas = ListaPolizas.Where(Function(x) x.DocumentosPendientesSubir > 0).ToList
					End If

					'-------------------------------------------------------------------------------------------------------
					'Filtro por las PENDIENTES DE REVISIÓN
					If PendientesRevision Then
						ListaPolizas = ListaPolizas.Where(Function(x) x.DocumentosPendientesComprobar > 0).ToList
					End If

					'-------------------------------------------------------------------------------------------------------
					'Suplementos pendientes de revisión
					If SuplementosPendientesRevision Then

						'Saco los ids de los documentos de suplementos pendientes de revisar
						Dim IdsSuplementoCorrecto = (From Doc In bd.documentospolizassg Where Doc.idFichero IsNot Nothing And Doc.FechaComprobacion Is Nothing Select Doc.idPoliza).GroupBy(Function(x) x).Select(Function(x) x.FirstOrDefault).ToList
						' Keeps supplements (NumeroSuplemento > 0) whose supplement documents are
						' not marked as reviewed and that have at least one uploaded document with
						' no check date.
						ListaPolizas = ListaPolizas.Where(Function(x) x.NumeroSuplemento > 0 And x.FechaDocumentosSuplementoRevisado Is Nothing And IdsSuplementoCorrecto.Contains(x.idPoliza)).ToList

					End If

					'-------------------------------------------------------------------------------------------------------
					'Filtro por la polizas sin recibos
					If SoloSinRecibosVigentes Then

						Dim hoy = Today.AddYears(-1)
						Dim menosDiez = Today.AddDays(-10)

						'-------------------------------------------------------------------------------------------------------
						'Saco los ids que tiene en recibos a la fecha indicada
						Dim IdsPolizasVigentes = (From rcbs In bd.recibos Where rcbs.FechaEfecto >= hoy AndAlso rcbs.FechaBaja Is Nothing Select rcbs.polizassg.companias.Codigo & "-" & rcbs.polizassg.NumeroPoliza).ToList
						' A policy is listed only if it has a number, took effect at least 10 days
						' ago, is not a rejected supplement, and its key matches none of the
						' receipts found. For example, a policy "C-7" whose only receipt took
						' effect two years ago is listed.
						ListaPolizas = ListaPolizas.Where(Function(x) x.NumeroPoliza IsNot Nothing AndAlso x.FechaEfecto <= menosDiez AndAlso x.RechazoSuplemento = False).Where(Function(x) Not IdsPolizasVigentes.Contains(x.CodigoCia & "-" & x.NumeroPoliza)).ToList

					End If

				End If

				'-------------------------------------------------------------------------------------------------------
				'Si la búsqueda por números no encuentra nada, se repite como búsqueda normal
				If ListaPolizas.Count = 0 AndAlso EsBusquedaPorNumeros Then
					EsBusquedaPorNumeros = False
					GoTo reseguir
				End If

			End If

		Catch ex As Exception

			IntentosFallidos += 1
			' Foreground errors are rethrown at once. Background calls retry up to three times,
			' four attempts in all, and the fourth failure is rethrown.
			If Not BackGround Then Throw New Exception(ex.Message, ex)

			If IntentosFallidos > 3 Then Throw New Exception(ex.Message, ex)


			GoTo seguir

		End Try

		Return ListaPolizas

	End Function

	Public Function ObtienePolizasListado() As List(Of vf_polizasextendidas)


		' Keys that are not handled return Nothing.
		Select Case Ttagi(OtrosParametros, "OPAR", "|").ToLower
			Case "listadoofertacaser201912"
				' The receipt cut-off is 400 days back. Tomador birth dates must fall between 70
				' and 30 years before today, with both ends inclusive.
				Dim fmax As Date = DateAndTime.Today.AddDays(-400)
				Dim fNacMax As Date = DateAndTime.Today.AddYears(-30)
				Dim fNacMin As Date = DateAndTime.Today.AddYears(-70)

				' Active policies in ramo "1" or "1-1" with a receipt that took effect after the
				' cut-off. Ramo "1" policies also need a 7-character plate that starts with a
				' digit and whose part from the fifth character on sorts after "FVJ". For example,
				' "1234GBC" passes because "GBC" > "FVJ".
				Dim consulta As IQueryable(Of polizassg) = bd.polizassg.Where(Function(x) x.FechaBaja Is Nothing And
												  (x.ramos.Codigo = "1-1" Or x.Matricula IsNot Nothing AndAlso x.Matricula.Length = 7 AndAlso "0123456789".Contains(x.Matricula.Substring(0, 1)) AndAlso x.Matricula.Substring(4) > "FVJ") And
												  (x.ramos.Codigo = "1" Or x.ramos.Codigo = "1-1") And
												  x.recibos.Any(Function(y) y.FechaEfecto > fmax))

				' Joins the chosen policies to the view by idPoliza so that the birth-date filter
				' can be applied and view rows returned.
				Dim lista As List(Of vf_polizasextendidas) = (From p In consulta
															  From v In bd.vf_polizasextendidas
															  Where v.idPoliza = p.idPoliza And v.FechaNacimientoTomador <= fNacMax And v.FechaNacimientoTomador >= fNacMin).Select(Function(x) x.v).ToList
				Return lista

		End Select

		Return Nothing
	End Function

	Private Sub ApLineas_Enlazar(Celda As EditGridCellData, Defecto As Boolean) Handles Me.Enlazar

		' A double-click or link on a row opens that policy's detail screen.
		If gc.CurrentItem IsNot Nothing Then
			Dim idPoliza As Integer = DirectCast(gc.CurrentItem, vf_polizasextendidas).idPoliza
			AbrirAp(New ucPolizaSG(idPoliza, Nothing, Nothing), "")
		End If
	End Sub

	Private Sub UC_EjecutarAccion(sender As Object, e As DevExpress.Xpf.Bars.ItemClickEventArgs, idAccion As Integer) Handles Me.EjecutarAccion

		Try

			Select Case idAccion
				Case 1
					AbrirAp(New ucExcelConsejoCierreAno, "")
				Case 2
					AbrirAp(New ucPolizasSGSinRecibos, "")
				Case 3
					If gc.CurrentItem IsNot Nothing Then
						Dim Pol As vf_polizasextendidas = DirectCast(gc.CurrentItem, vf_polizasextendidas)
						' A supplement can only be started from a policy that already has a
						' number.
						If Pol.NumeroPoliza IsNot Nothing AndAlso Pol.NumeroPoliza <> "" Then
							AbrirAp(New ucPolizaSG(Nothing, Pol.idPoliza, Nothing), "")
						Else
							DXMessageBox.Show("No se puece crear si aún no tiene nº de póliza")
						End If
					End If
				Case 4

					' Labels are printed for the selected rows. Nothing is printed if the
					' selection is empty.
					Dim p As List(Of vf_polizasextendidas) = gc.ElementosSeleccionados.Cast(Of vf_polizasextendidas).ToList

					If p.Count = 0 Then
						DXMessageBox.Show("No se ha seleccionado ninguna póliza", "Atención")
					Else

						Dim lb() As String = teBusqueda.Text.Split(" "c)
						Dim lstIdsPolizas As List(Of String) = lb.Where(Function(x) x.Trim <> "").ToList

						' In OR mode, each space-separated word in the search box is treated as a
						' policy number, and the labels follow the order of those words.
						Dim modoOr = cbModoOR.IsChecked And lstIdsPolizas.Count > 0

						If modoOr Then

							Dim contador As Double = 0
							For Each numeroPoliza As String In lstIdsPolizas

								' Among selected rows with this number, the highest supplement
								' gets the word's position and the others get -1, so they are
								' dropped at the filter below. For example, the search "A B" with
								' selected A and B supplements 0 and 1 prints A (position 0), then
								' B supplement 1 (position 1).
								Dim lpc As List(Of vf_polizasextendidas) = (p.Where(Function(x) x.NumeroPoliza = numeroPoliza).OrderByDescending(Function(x) x.NumeroSuplemento)).ToList

								If lpc.Count > 0 Then
									For li = 0 To lpc.Count - 1
										If li = 0 Then
											lpc(li).LibreDoble_TMP_1 = contador
										Else
											lpc(li).LibreDoble_TMP_1 = -1
										End If
									Next
								Else
									' A word that matches no selected row is reported, but its
									' position is still used up by the counter.
									DXMessageBox.Show("Atención la Póliza " & numeroPoliza & " no existe.")
								End If

								contador += 1
							Next

							p = (From x In p Where x.LibreDoble_TMP_1 >= 0).OrderBy(Function(x) x.LibreDoble_TMP_1).ToList

						End If

						' First throws if no template with code ETI8X3 exists, and the catch below
						' then shows the error.
						Dim IdPlantillaEtiquetas As Integer = (From x As plantillas In bd.plantillas Where x.Codigo = "ETI8X3").First.idPlantilla

						' Each label has the tomador name, the address, "postcode - town" and the
						' province.
						Dim etiquetas As List(Of Etiquetas) = (From x As vf_polizasextendidas In p
															   Select New Etiquetas() With {.Campo1 = x.Tomador, .Campo2 = x.DireccionTomador,
																.Campo3 = x.CodigoPostalTomador & " - " & x.PoblacionTomador, .Campo4 = x.ProvinciaTomador}).ToList

						ImprimeXtraReport(bd, IdPlantillaEtiquetas, etiquetas)

					End If

				Case 5

					Dim wind As New dxwDocPenSubir

					If wind.ShowDialog = True Then
						' The dialog's ramo, document type and company go to the general search,
						' which then lists policies that lack that document type.
						ObtienePolizasAsync(False, wind.idRamo, wind.idTipoDoc, wind.idCia)
					End If


				Case 6

					If Not DXSplashScreen.IsActive Then
						DXSplashScreen.Show(Of SplashScreenJalberen)(WindowStartupLocation.CenterScreen, Nothing, SplashScreenClosingMode.Default)
						DXSplashScreen.SetState("Cargando ...")
					End If

					' Each ramo lookup throws if its code is missing.
					Dim idRamo331 As Integer = (From x As ramos In bd.ramos Where x.Codigo = "3-3-1").First.idRamo
					Dim idRamo33 As Integer = (From x As ramos In bd.ramos Where x.Codigo = "3-3").First.idRamo

					Dim idRamo332 As Integer = (From x As ramos In bd.ramos Where x.Codigo = "3-3-2").First.idRamo

					' Active policies in the three ramos that have a live receipt not yet expired
					' and a tomador entity whose CIF starts with F, V or G. The columns are
					' projected in memory, with FechaVencimiento taken from the latest live
					' receipt.
					Dim polizas = (From p In bd.polizassg Where p.FechaBaja Is Nothing And (p.idRamo = idRamo331 Or p.idRamo = idRamo33 Or p.idRamo = idRamo332) And p.recibos.Any(Function(y) y.FechaBaja Is Nothing And y.FechaVencimiento >= Today) And p.entidadespolizas.Any(Function(Y) (Y.entidades.CIF.StartsWith("F") Or Y.entidades.CIF.StartsWith("V") Or Y.entidades.CIF.StartsWith("G")) And Y.EsTomador = True)).ToList.Select(Function(x) New With {
							.NumeroPoliza = x.NumeroPoliza,
							.Compañía = x.companias.Nombre,
							.Ramo = x.ramos.Codigo,
							.CIF = x.EntidadPolizaTomador.entidades.CIF,
							.RazonSocial = x.EntidadPolizaTomador.entidades.RazonSocial,
							.Telefono1 = x.EntidadPolizaTomador.Telefono1,
							.Telefono2 = x.EntidadPolizaTomador.Telefono2,
							.FechaVencimiento = x.recibos.Where(Function(y) y.FechaBaja Is Nothing And y.FechaVencimiento >= Today).OrderByDescending(Function(Z) Z.FechaVencimiento).FirstOrDefault.FechaVencimiento}).ToList

					Dim xls As Byte() = tsWPF.Utilidades.Varias.IEnumerableAExcel(polizas)

					' The workbook is written to a new, unused file name in the temporary folder
					' and then opened with its associated program.
					Dim archivo As String = ObtieneFicheroNoExistente(Comun.RutaTemporal, "PolizasPymesCooperativas-" & Now.ToString("yyyy-MM-dd"), "xlsx")
					IO.File.WriteAllBytes(archivo, xls)
					Process.Start(archivo)

					If DXSplashScreen.IsActive Then DXSplashScreen.Close()

			End Select

			If DXSplashScreen.IsActive Then DXSplashScreen.Close()

		Catch ex As System.Exception
			ErrorNoControladoAp(Me, ex)
			If DXSplashScreen.IsActive Then DXSplashScreen.Close()
			DXMessageBox.Show(ex.Message, "Error")
		End Try

	End Sub

#Region "BUSQUEDAS"
	Private Sub BtBuscar_Click(sender As Object, e As RoutedEventArgs)

		ObtienePolizasAsync(False, Nothing, Nothing, Nothing)

	End Sub

	Private Sub ucPolizasSG_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
		teBusqueda.SelectAll()
	End Sub

	Public Async Sub ObtienePolizasAsync(Background As Boolean, Optional idRamo As Integer? = Nothing, Optional idTipoDocumento As Integer? = Nothing, Optional idCia As Integer? = Nothing)

		Try
			Dim ListaPolizas As New List(Of vf_polizasextendidas)
			Dim FechaInicio As Date? = Nothing
			Dim FechaFin As Date? = Nothing

			' All filter values are read here on the UI thread, because the worker task below
			' cannot access the controls.
			If teFechaInicio.EditValue IsNot Nothing Then FechaInicio = DirectCast(teFechaInicio.EditValue, Date?)
			If teFechaFin.EditValue IsNot Nothing Then FechaFin = DirectCast(teFechaFin.EditValue, Date?)

			Dim Todos As Boolean? = cbIncluirTodos.IsChecked
			Dim IncluirNoAceptados As Boolean? = cbIncluirPendientesAceptacion.IsChecked
			Dim PendientesRevision As Boolean? = rbPendientesRevision.IsChecked
			Dim PendientesDocumentacion As Boolean? = rbPendientesDocumentacion.IsChecked
			Dim SuplementosPendientesRevision As Boolean? = rbSuplementosPendientesRevision.IsChecked
			Dim SoloSinRecibosVigentes As Boolean? = rbPolizasSinRecibos.IsChecked
			Dim ModoOr As Boolean? = cbModoOR.IsChecked
			Dim TextoBusqueda As String = teBusqueda.Text.Trim

			' A background load disables the container instead of showing the splash. Passing
			' Background on to ObtienePolizas also turns on its retries.
			If Background Then
				ContenedorAplicacion.IsEnabled = False
				Await Task.Run(Sub()
								   ' Nullable checkbox values are unwrapped with Value when
								   ' passed. The worker assigns the result to the shared list,
								   ' which is bound to the grid after the Await.
								   ListaPolizas = ObtienePolizas(Background, FechaInicio, FechaFin, Todos.Value, IncluirNoAceptados.Value, PendientesDocumentacion.Value, PendientesRevision.Value, SuplementosPendientesRevision.Value, SoloSinRecibosVigentes.Value, TextoBusqueda, ModoOr.Value, idRamo, idTipoDocumento, idCia)
							   End Sub)
			Else
				If Not DXSplashScreen.IsActive Then DXSplashScreen.Show(Of SplashScreenJalberen)(WindowStartupLocation.CenterScreen, Nothing, SplashScreenClosingMode.Default)
				DXSplashScreen.SetState("Buscando Polizas ...")
				ListaPolizas = ObtienePolizas(Background, FechaInicio, FechaFin, Todos.Value, IncluirNoAceptados.Value, PendientesDocumentacion.Value, PendientesRevision.Value, SuplementosPendientesRevision.Value, SoloSinRecibosVigentes.Value, TextoBusqueda, ModoOr.Value, idRamo, idTipoDocumento, idCia)
			End If

			gc.ItemsSource = ListaPolizas
			DataContext = ListaPolizas

		Catch ex As Exception
			' Foreground failures are logged and shown. Background failures just clear the grid
			' and data context.
			If Not Background Then
				ErrorNoControladoAp(Me, ex)
				If DXSplashScreen.IsActive Then DXSplashScreen.Close()
				DXMessageBox.Show(ex.Message, "Error")
			Else
				gc.ItemsSource = Nothing
				DataContext = Nothing
			End If
		Finally
			' Runs on every path, so the container is re-enabled and the splash closed even after
			' an error.
			ContenedorAplicacion.IsEnabled = True
			If DXSplashScreen.IsActive Then DXSplashScreen.Close()
		End Try

	End Sub

#End Region


End Class
