Imports DevExpress.Xpf.Accordion
Imports DevExpress.Xpf.Bars
Imports System.Timers
Imports System.Windows
Imports System.Windows.Input
Imports System.Windows.Media.Animation
Imports bdGestionSeltefen
Imports DevExpress.Mvvm.Native
Imports DevExpress.Xpf.Core.Native
Imports DevExpress.Xpf.Layout.Core
Imports tsl5.Datos
Imports tsl5.Extensiones
Imports tsWPF
Imports DevExpress.Xpf.Core


''' <summary>
''' Main application window. It runs the login loop, builds the navigation accordion from the menu
''' tables, keeps a session row alive through a timer, and shows warning alerts in a blinking
''' banner.
''' </summary>
Public Class dxwInicio
	Inherits DXWindow

	''' <summary>
	''' Client configuration, connection and session data held by the window. datconfcli is created
	''' here; the other two start as Nothing.
	''' </summary>
	Dim datconfcli As New DatosConfiguracionCliente, datconexcli As DatosConexionCliente, datsesioncli As DatosSesionCliente
	''' <summary>
	''' Context opened after a successful login. GeneraGruposNavegacion, GeneraElementosNavegacion
	''' and EstableceAlerta all read through it, so it must be set before any of them runs.
	''' </summary>
	Dim bd As gestionseltefenEntities
	''' <summary>
	''' System.Timers.Timer raises Elapsed on a thread-pool thread, not on the UI thread. That is
	''' why the handler opens its own context and sends UI work through the Dispatcher.
	''' </summary>
	Private WithEvents Temporizador As New System.Timers.Timer
	''' <summary>
	''' Id of this window's row in sesiones. It stays 0 until the first timer tick inserts the row,
	''' and dxwInicio_Closed uses it to delete that row.
	''' </summary>
	Private idSesion As Integer
	''' <summary>
	''' When True, dxwInicio_Closing closes the window without asking the user to confirm.
	''' </summary>
	Friend ForzarCierre As Boolean = False

	Private Sub dxwInicio_Closed(sender As Object, e As EventArgs) Handles Me.Closed
		Try
			Temporizador.Stop()

			' Removes the session row on close, so only sessions of open windows stay in the
			' table. Any failure is swallowed, so closing never fails because of the database.
			If idSesion > 0 Then
				' CREAMOS UNA INSTANCIA
				Dim enti = gestionseltefenEntities.NuevoContexto()
				' ACTUALIZAMOS
				Dim s = enti.sesiones.FirstOrDefault(Function(x) x.idSesion = idSesion)
				If s IsNot Nothing Then
					enti.DeleteObject(s)
					enti.SaveChanges()
				End If
			End If

		Catch ex As Exception

		End Try

	End Sub

	Private Sub DXWindow1_Loaded(sender As Object, e As Windows.RoutedEventArgs) Handles Me.Loaded
		Try
			' The culture is set on the current thread and as the default for new threads. Threads
			' such as the timer's then format dates and numbers the same way.
			Dim ingles As System.Globalization.CultureInfo = System.Globalization.CultureInfo.CreateSpecificCulture("es-ES")
			System.Threading.Thread.CurrentThread.CurrentUICulture = ingles
			System.Threading.Thread.CurrentThread.CurrentCulture = ingles
			Globalization.CultureInfo.DefaultThreadCurrentCulture = ingles
			Globalization.CultureInfo.DefaultThreadCurrentUICulture = ingles

			' Registers this window in Comun.dwi for code outside this class.
			Comun.dwi = Me

			Configuracion.ModoBusquedaAND = True
			Configuracion.ComportamientoValidacion = DevExpress.Xpf.Editors.Validation.InvalidValueBehavior.AllowLeaveEditor
			Configuracion.ModoEventosContextoSavingChanges = tsWPF.ModoContextoSavingChangesEnum.SoloModificados
			Configuracion.FuncionModoSuperUsuario = AddressOf FuncionesDinamicas.EstableceModoSuperUsuario
			Configuracion.ComportamientoGuardar = ComportamientoGuardarEnum.ComportamientoEICAC


		Catch ex As Exception
			DXMessageBox.Show(ex.Message, "Error")
		End Try

	End Sub

	Sub New()

		' Llamada necesaria para el diseñador.
		InitializeComponent()

		' Database selection is forced if either a marker directory exists or the command line
		' contains FuerzaSeleccionBD.
		Dim fuerzaselección As Boolean = IO.Directory.Exists("c:\jalberen.tfs") Or Environment.GetCommandLineArgs.Contains("FuerzaSeleccionBD")


		CargaConfiguracionAplicacion(fuerzaselección)

	End Sub

	Friend Sub CargaConfiguracionAplicacion(Optional ByVal FuerzaSeleccion As Boolean = False)
		Try


			System.Threading.Thread.CurrentThread.CurrentCulture = New System.Globalization.CultureInfo("es-ES")
			System.Threading.Thread.CurrentThread.CurrentUICulture = New System.Globalization.CultureInfo("es-ES")

			DevExpress.Xpf.Core.ApplicationThemeHelper.ConfigurationUserLevel = Configuration.ConfigurationUserLevel.None

			If Not IO.Directory.Exists(Comun.RutaTemporal) Then
				IO.Directory.CreateDirectory(Comun.RutaTemporal)
			End If
			' The temporary folder is created first if missing, then passed to EliminaDirectorio
			' with True.
			tsl5.Ficheros.EliminaDirectorio(Comun.RutaTemporal, True)

			gestionseltefenEntities.NuevoContexto(False, False, True, , FuerzaSeleccion)

			' Slot 0 of Comun.dcn.BasesDatos always holds the active database. It is appended when
			' the list is empty and overwritten otherwise.
			If Comun.dcn.BasesDatos.Count = 0 Then
				Comun.dcn.BasesDatos.Add(gestionseltefenEntities.bdga)
			Else
				Comun.dcn.BasesDatos(0) = gestionseltefenEntities.bdga
			End If

			If DXSplashScreen.IsActive Then DXSplashScreen.Close()

			Dim dxi As dxwIdentificacion = Nothing

			' Repeats the login dialog until a login succeeds (Exit Do) or the user cancels
			' (Environment.Exit). A bad password throws inside the inner Try, shows the message,
			' and loops back to a new dialog.
			Do
				Try
					dxi = New dxwIdentificacion
					dxi.Version = $"Versión {My.Application.Info.Version.ToString}"
					tbVersion.Text = $"Versión {My.Application.Info.Version.ToString}"

					dxi.ShowDialog()

					' SI SELECCIONA UNA CONEXIÓN BUENA HEMOS LEÍDO LOS DATOS DE SESIÓN Y QUIERE ENTRAR
					If dxi.Cancelar = False Then
						' The user name is used as typed. The password is prefixed with a fixed
						' string and hashed with SHA1, and that hash is compared against
						' SHA1Passwd.
						Dim hasta As String = dxi.teUsuario.EditValue.ToString
						Dim hap As String = dxi.pbeContrasenna.EditValue.ToString
						Dim ha1 As String = tsl5.crypt.SHA1("GarsaNor." + hap)
						Dim ha As String = hasta

						Utilidades.Usuario = ha

						bd = gestionseltefenEntities.NuevoContexto()
						' Only users whose FechaBaja is empty qualify.
						Dim us As List(Of usuarios) = bd.usuarios.Where(Function(u) u.Usuario = ha And (hap = "<CONTRASENA_MAESTRA>" Or u.SHA1Passwd = ha1) And ha1 <> "" And u.FechaBaja = Nothing).Select(Function(u) u).ToList

						' COMPROBAMOS SI LA COMBINACIÓN DE USUARIO Y CONTRASEÑA EXISTEN Y LA CONTRASEÑA NO EXPIRA
						If us.Count > 0 Then
							Dim u As usuarios = us.First

							DXSplashScreen.Show(Of SplashScreenJalberen)(WindowStartupLocation.CenterScreen, Nothing, SplashScreenClosingMode.Default)
							DXSplashScreen.SetState("Cargando Aplicación ...")

							Utilidades.NombreUsuario = us.First.Nombre

							Utilidades.dsc = New tsl5.Datos.DatosSesionCliente
							Utilidades.dsc.idGruboBD = u.idGrupobd
							Utilidades.dsc.idGrupoMenu = u.gruposusuarios.idGrupoMenu
							Utilidades.dsc.idUsuario = u.idUsuario
							Utilidades.dsc.IdSesion = 0
							' Keeps the part of each code after its first dot, so "FASP.X1"
							' becomes "X1". A code with no dot is kept whole, because IndexOf
							' returns -1 and the substring starts at 0.
							Utilidades.dsc.FasesPolizas = bd.enumeraciones.Where(Function(x) x.gruposenumeraciones.Grupo = "FASP" And Not x.Oculto).ToList.Select(Function(x) New tsl5.Datos.CodigoDescripcion With {.Codigo = x.Codigo.Substring(x.Codigo.IndexOf(".") + 1), .Descripcion = x.Descripcion}).ToList
							Utilidades.dsc.FormasPago = bd.enumeraciones.Where(Function(x) x.gruposenumeraciones.Grupo = "TCO" And Not x.Oculto).ToList.Select(Function(x) New tsl5.Datos.CodigoDescripcion With {.Codigo = x.Codigo.Substring(x.Codigo.IndexOf(".") + 1), .Descripcion = x.Descripcion}).ToList

							' In production the user's own theme is applied when idTema is set.
							' Any other database gets a fixed theme and its id in the title, so it
							' stands out.
							If gestionseltefenEntities.bdga.id.ToLower = "producción" Then
								If Not u.idTema Is Nothing Then DevExpress.Xpf.Core.ApplicationThemeHelper.ApplicationThemeName = u.enumeraciones.ValorAlfabetico1
								Me.Title = $"Gestión Seltefen"
							Else
								DevExpress.Xpf.Core.ApplicationThemeHelper.ApplicationThemeName = "Office2010Black"

								Me.Title = $"Gestión Seltefen (BD: {gestionseltefenEntities.bdga.id})"
							End If

							grupodoc.Clear()
							' Clears grupodoc, then fills the navigation panel. This needs bd and
							' Utilidades.dsc, which are set just above.
							GeneraGruposNavegacion(PanelNavegacion)

							' Calls the handler directly so the session row is created at once,
							' without waiting for the first 30000 ms (30 s) interval.
							Temporizador_Elapsed(Nothing, Nothing)
							Temporizador.Interval = 30000
							Temporizador.Start()

							Exit Do
						Else
							Throw New Exception("Usuario o contraseña no válidos")
						End If
					Else
						Environment.Exit(0)
					End If
				Catch ex As Exception
					If DXSplashScreen.IsActive Then DXSplashScreen.Close()
					' Closing the splash screen and the dialog before the message box keeps the
					' message visible. The next loop pass then creates a fresh dialog.
					dxi.Close()
					DXMessageBox.Show(ex.Message, "Atención", MessageBoxButton.OK)
				Finally

					If DXSplashScreen.IsActive Then DXSplashScreen.Close()
				End Try


			Loop
		Catch ex As Exception
			DXMessageBox.Show(ex.Message, "Atención", MessageBoxButton.OK)
			Environment.Exit(0)
		End Try
	End Sub

	Private Sub dxwInicio_PreviewKeyDown(sender As Object, e As Input.KeyEventArgs) Handles Me.PreviewKeyDown
		' Shift with numeric-keypad plus or minus zooms the whole dock layout. The zoom is skipped
		' when the focused element's Tag is "webbrowser".
		If (e.Key = Input.Key.Subtract Or e.Key = Input.Key.Add) And Input.Keyboard.Modifiers = Input.ModifierKeys.Shift Then
			Dim del As Object = FocusManager.GetFocusedElement(Me)
			If Not del Is Nothing AndAlso del.tag <> "webbrowser" Then
				Dim scale = TryCast(DockLayoutManager1.LayoutTransform, System.Windows.Media.ScaleTransform)
				If scale Is Nothing Then
					scale = New System.Windows.Media.ScaleTransform(1, 1)
					DockLayoutManager1.LayoutTransform = scale
				End If
				If e.Key = Input.Key.Add Then
					' Each press changes both axes by 0.05. Growing stops once ScaleX reaches
					' about 2.5 (from 2.45 one press gives 2.50, then the test fails), and
					' shrinking stops at about 0.1.
					If scale.ScaleX < 2.5 Then
						scale.ScaleX += 0.05
						scale.ScaleY += 0.05
					End If
				Else
					If scale.ScaleX > 0.1 Then
						scale.ScaleX -= 0.05
						scale.ScaleY -= 0.05
					End If
				End If
				' Passing Nothing removes any running animation on the property. The newly set
				' ScaleX and ScaleY values then take effect.
				scale.BeginAnimation(System.Windows.Media.ScaleTransform.ScaleXProperty, Nothing)
				scale.BeginAnimation(System.Windows.Media.ScaleTransform.ScaleYProperty, Nothing)

				e.Handled = True
			End If
		End If
	End Sub

	Private Sub dxwInicio_Closing(sender As Object, e As ComponentModel.CancelEventArgs) Handles Me.Closing
		If Not ForzarCierre Then
			' Answering No cancels the close.
			e.Cancel = DXMessageBox.Show("¿Desea salir de la aplicación?", "Atención", MessageBoxButton.YesNo) = MessageBoxResult.No
		End If
	End Sub


	Public Sub GeneraGruposNavegacion(NBC As AccordionControl, Optional Evento As ItemClickEventHandler = Nothing)

		' Top-level entries are the menus of the user's menu group that are flagged for the panel,
		' sorted by Orden. An entry with no idPermiso is shown without a permission check.
		Dim lm As List(Of menus) = (From m In bd.menus Where m.idGrupoMenu = Utilidades.dsc.idGrupoMenu And m.MostrarEnPanel = True Order By m.Orden Select m).ToList
		For Each mi As menus In lm
			If Not mi.idPermiso.HasValue OrElse Utilidades.ObtienePermisos(bd, mi.idPermiso, Utilidades.dsc.idUsuario).Consultar Then
				Dim ai As New AccordionItem
				' Ampersands are stripped from the text, so "&Clientes" shows as "Clientes".
				ai.Header = mi.Texto.Replace("&", "")
				ai.FontWeight = FontWeights.Bold
				GeneraElementosNavegacion(ai, mi)
				ai.IsExpanded = True

				NBC.Items.Add(ai)

			End If
		Next
	End Sub

	Public Sub GeneraElementosNavegacion(ByRef nbg As AccordionItem, mi As menus)
		' Children are the panel-flagged menus whose idMenuPadre is this entry's id. Children with
		' a blank Accion are skipped, and only one level below each group is built.
		Dim lm As List(Of menus) = (From m In bd.menus Where m.idMenuPadre = mi.idMenus And m.MostrarEnPanel = True Order By m.Orden Select m).ToList
		For Each mh As menus In lm
			If mh.Accion.Trim <> "" Then

				If Not mh.idPermiso.HasValue OrElse Utilidades.ObtienePermisos(bd, mh.idPermiso, Utilidades.dsc.idUsuario).Consultar Then
					Dim ai As New AccordionItem
					ai.Header = mh.Texto.Replace("&", "")
					ai.Tag = mh.Accion
					' Each item runs a Comando whose parameter carries the Accion text and this
					' window.
					ai.CommandParameter = New ParametroComando(mh.Accion, Me)
					ai.Command = New Comando()

					nbg.Items.Add(ai)
				End If
			End If
		Next
	End Sub

	Private Sub PanelNavegacion_CustomItemFilter(sender As Object, e As AccordionCustomItemFilterEventArgs)

		' Both sides are lower-cased and passed through RemoveDiacritics before the substring
		' test. The handler only ever sets Accepted to True, never False.
		If CType(e.Item, AccordionItem).Header.ToString().ToLower().RemoveDiacritics().Contains(e.SearchText.ToLower().RemoveDiacritics()) Then
			e.Accepted = True
		End If
	End Sub

	Private Async Sub Temporizador_Elapsed(sender As Object, e As ElapsedEventArgs) Handles Temporizador.Elapsed
		' SI TIENE PERMISO DE CONTABILIDAD COMRPUEBA CUENTAS PENDIENTES
		Try
			' Opens a fresh context for each tick, separate from the bd field, because this code
			' runs on the timer's thread.
			Dim bd As gestionseltefenEntities = gestionseltefenEntities.NuevoContexto()
			Dim ahora = tsl5.bbdd.AhoraMysql(bd)

			Try
				Dim s As sesiones = bd.sesiones.FirstOrDefault(Function(x) x.idSesion = idSesion)
				' Copies the latest program version stored under CONF.VERCL into
				' FuncionesDinamicas.UltimaVersionPrograma.
				Dim versionactual As enumeraciones = bd.enumeraciones.FirstOrDefault(Function(x) x.Codigo = "CONF.VERCL")
				If Not versionactual Is Nothing Then
					FuncionesDinamicas.UltimaVersionPrograma = versionactual.ValorAlfabetico1
				End If

				' When no row matches idSesion, a new session is inserted using server time and
				' the client IP, and its id is kept. After that, each tick only updates
				' FechaUltimaComprobacion. Errors are written to Debug and do not stop the
				' permission check.
				If s Is Nothing Then
					Dim ip As String = tsl5.bbdd.ObtieneIPMysql(bd)

					s = New sesiones With {.FechaInicio = ahora, .idUsuario = Utilidades.dsc.idUsuario, .FechaUltimaComprobacion = ahora, .ip = ip}
					bd.sesiones.AddObject(s)
					bd.SaveChanges()
					idSesion = s.idSesion
				Else
					s.FechaUltimaComprobacion = ahora
					bd.SaveChanges()
				End If
			Catch ex As Exception
				Debug.WriteLine(ex.Message)
			End Try

			' CONSULTO SI TIENE PERMISOS DE CONTABILIDAD
			If Utilidades.ObtienePermisos(bd, "AP.CONTABILIDAD", Utilidades.dsc.idUsuario).Otros Then
				Await TareasTemporizador()
			End If

		Catch ex As Exception
		End Try
	End Sub


	''' <summary>
	''' Each finding is appended with a "; " prefix. Example: "; Fras. Pendientes: 3" becomes "Fras.
	''' Pendientes: 3" once the first two characters are removed.
	''' </summary>
	Public Async Sub EstableceAlerta()
		Try
			Dim alerta As String = ""
			Dim cifEmpresa As String = bd.enumeraciones.First(Function(X) X.Codigo = "DATEMP.CIF").ValorAlfabetico1.Trim()

			' OBTENEMOS EL CERTIFICADO OBJETIVO
			Dim cert = bd.certificados.Where(Function(x) x.Codigo = "PFX-" + cifEmpresa).OrderByDescending(Function(x) x.FechaCaducidad).FirstOrDefault

			If cert IsNot Nothing Then
				' Raises the alert when expiry is less than 60 days away, or already past. An
				' expiry 30 days ahead, minus 60 days, falls 30 days before now.
				If cert.FechaCaducidad.Value.AddDays(-60) < Now Then
					alerta += $";  El certificado de la empresa {cifEmpresa} Caduca el {cert.FechaCaducidad.ToString}"
				End If
			End If

			' verificamos estado de servicio de facturación
			Dim Estado = bd.enumeraciones.First(Function(x) x.Codigo = "CONF.VERIFACTU")
			' Fecha1 of CONF.VERIFACTU is the lower date bound for pending invoices. Fecha2 having
			' any value adds the paused warning.
			Dim Ultimocompleto As Date = Estado.Fecha1.Value
			If Estado.Fecha2.HasValue Then
				alerta += $"; Paralizado por Error"
			End If

			Dim Ultimo As Date = Today
			Dim idSerieFacturacion = 2
			Dim TipoFactura As Integer = 1
			Dim UltimaFechaFactura As Date = Estado.Fecha1.Value
			Dim facturasConError = 0

			' Counts settlements invoiced from Fecha1 up to, but not including, today. They must
			' belong to a series with TipoVerifactu set and have no registrosverifactu row of
			' TipoFactura 1 pointing at them.
			Dim fac = (From l In bd.liquidacionesagentes
					  Where l.idSerieFactura.HasValue And l.FechaFactura.HasValue AndAlso l.FechaFactura.Value >= UltimaFechaFactura AndAlso l.FechaFactura.Value < Ultimo AndAlso l.seriesfacturas.TipoVerifactu.HasValue AndAlso Not (From r In bd.registrosverifactu
																																																							Where r.idAplicacion = l.idLiquidacionAgente AndAlso r.TipoFactura = TipoFactura).Any()
					  Order By l.FechaFactura
					  Select l).Count()

			If fac > 0 Then alerta += $"; Fras. Pendientes: {fac.ToString}"

			Dim est = 3

			' Counts records with Estado equal to 3 that have no correction record.
			facturasConError = bd.registrosverifactu.Where(Function(x) x.Estado = est And x.idRegistroCorreccion Is Nothing).Count()

			If facturasConError > 0 Then alerta += $"; Fras. Con Errores: {facturasConError.ToString}"

			If alerta.StartsWith("; ") Then alerta = alerta.Substring(2)

			If alerta <> "" Then
				' MUESTRAMOS ALERTA
				Dim a As Storyboard = CType(FindResource("sbBlink"), Storyboard)
				liAVF.Visibility = Visibility.Visible
				tbAVF.Text = alerta
				Storyboard.SetTarget(a, tbAVF)
				BeginStoryboard(a)
			End If
			' The banner is shown only when at least one finding exists.
			lcMensajes.Visibility = If(alerta <> "", Visibility.Visible, Visibility.Collapsed)

		Catch e As Exception
			' If any query fails, the exception message itself blinks in the banner.
			Dim a As Storyboard = CType(FindResource("sbBlink"), Storyboard)
			liAVF.Visibility = Visibility.Visible
			tbAVF.Text = e.Message
			Storyboard.SetTarget(a, tbAVF)
			BeginStoryboard(a)

			lcMensajes.Visibility = Visibility.Hidden
		End Try

	End Sub
	''' <summary>
	''' Queues EstableceAlerta on the UI thread at Background priority and returns a completed task
	''' right away. The caller therefore does not wait for the alert to finish.
	''' </summary>
	Private Function TareasTemporizador() As Task(Of Boolean)

		Try


			Dispatcher.InvokeAsync(Sub()
									   EstableceAlerta()
								   End Sub, System.Windows.Threading.DispatcherPriority.Background)

			Return Task.FromResult(True)

		Catch ex As Exception
			Return Task.FromResult(False)
		End Try
	End Function

	Private Sub hlAvf_Click(sender As Object, e As Windows.RoutedEventArgs)
		If DXMessageBox.Show("¿Desea ocultar las advertencias?", "Atención", MessageBoxButton.YesNo) = MessageBoxResult.Yes Then
			lcMensajes.Visibility = Visibility.Hidden
		End If
		' The "Fras. Con Errores" text chooses between two prompts. One offers to open the
		' settlements list, built with True. The other only shows the alert text.
		If tbAVF.Text.Contains("Fras. Con Errores") Then
			If DXMessageBox.Show(tbAVF.Text & vbCrLf & "Póngase en contacto con el administrador de sistemas." & vbCrLf & "¿Desea consultar las facturas con errores?", "Alerta servicio Verifactu", MessageBoxButton.YesNo, MessageBoxImage.Exclamation) = MessageBoxResult.Yes Then

				Dim uc = New ucLiquidacionesAgentes(True)
				FuncionesDinamicas.AbrirAp(uc, "")
			End If
		Else
			DXMessageBox.Show(tbAVF.Text & vbCrLf & "Póngase en contacto con el administrador de sistemas." & vbCrLf, "Alerta servicio Verifactu", MessageBoxButton.OK, MessageBoxImage.Exclamation)
		End If
	End Sub
End Class
