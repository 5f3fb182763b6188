' Lists single-payment insurance policies (duration enumeration "DUR.U") whose expiry date is
' already past, and lets the user mark selected ones as cancelled. The bd context created in
' ObtieneBD is shared by the permission lookup, the query and the cancel action, so ObtieneBD has
' to run before them. ObtienePolizasAsync reads the filter controls, runs ObtienePolizas either on
' a worker thread or under a splash screen, and binds the result to grid gc. Activating a row
' opens ucPolizaSG for that policy. Action 1 writes a cancellation date and cause to each selected
' policy, then reloads the list.
Imports System.ComponentModel
Imports DevExpress.Xpf.Grid
Imports DevExpress.Utils
Imports DevExpress.Mvvm.ModuleInjection
Imports DevExpress.Xpf.Layout.Core
Imports DevExpress.Xpf.Docking

Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input

Imports tsWPF
Imports tsWPF.modExtensiones
Imports tsWPF.Utilidades
Imports DevExpress.Xpf.Core

Imports VB = Microsoft.VisualBasic
Imports System.Data.Entity
Imports System.Linq.Dynamic

Partial Public Class ucPolizasPagoUnico : Inherits tsWPF.tsUserControl
	''' <summary>
	''' Assigned only in ObtieneBD. Any member that uses it before that call gets a null reference.
	''' </summary>
	Dim bd As bdGestionSeltefen.gestionseltefenEntities

	''' <summary>
	''' Column names of the view, passed to GeneraExpresionBusqueda to build the dynamic search
	''' predicate.
	''' </summary>
	Private _CamposBusquedaNumericos() As String = {"idPoliza"}
	Private _CamposBusquedaAlfabeticos() As String = {"Tomador", "NumeroPoliza", "Matricula", "CIFTomador"}

	Public Sub New()

		InitializeComponent()

	End Sub

	Public Overrides ReadOnly Property idRegistroAplicacionActual As String
		Get
			' Appends the lower-cased OPAR value from OtrosParametros, so the same screen opened
			' with different parameters gets different ids.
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
		' Fills the action combo only once. Its single entry, id 1, matches Case 1 in
		' UC_EjecutarAccion and is preselected.
		If Me.ContenedorAplicacion.cbAcciones.ItemsSource Is Nothing Then
			Dim la As New List(Of Accion)
			la.Add(New Accion With {.idAccion = 1, .Descripcion = "MARCA PÓLIZAS COMO BAJA"})
			Me.ContenedorAplicacion.cbAcciones.ItemsSource = la
			Me.ContenedorAplicacion.beAcciones.EditValue = la.First.idAccion
		End If
	End Sub

	Public Overrides Sub EstableceTitulo()
		docpanel.Caption = "Pólizas Pago Único"
	End Sub

	Public Overrides Sub Cargado()
		Me.GridSeleccion = gc
		' Grid columns are generated from the view's type rather than declared by hand.
		Dim t As Type : t = GetType(bdGestionSeltefen.vf_polizasextendidas)
		gc.AgregaTodosCampos(t, False, True)
	End Sub

	Private Sub Nuevo() Handles Me.BotonNuevoPulsado
		' Opens the detail screen with no policy id, whereas row activation passes one.
		AbrirAp(New ucPolizaSG(Nothing, Nothing, Nothing), "")
	End Sub

	Public Overrides Function EstableceDCPrincipal(Optional Background As Boolean = False, Optional FuerzaNuevo As Boolean = False, Optional Refrescar As Boolean = False) As Comun.EstadosAplicacion
		Try
			' The query runs only for background loads or refresh requests. Otherwise the screen
			' just returns Consulta, and the search button loads the data.
			If Background Or Refrescar Then
				ObtienePolizasAsync(Background)
			End If

		Catch ex As Exception
			ErrorNoControladoAp(Me, ex)
			DXMessageBox.Show(ex.Message, "Error")
		End Try

		Return Comun.EstadosAplicacion.Consulta
	End Function

	Private Sub uc_TeclaFuncionPulsada(sender As Object, e As System.Windows.Input.KeyEventArgs) Handles Me.TeclaFuncionPulsada
	End Sub

	Public Overrides Function ObtieneBD() As Object
		bd = bdGestionSeltefen.gestionseltefenEntities.NuevoContexto(False, False, True, Nothing, True, Nothing)
		Return bd
	End Function

	Public Overrides Function ObtienePermisos() As Permisos
		Dim p As Permisos : p = bdGestionSeltefen.Utilidades.ObtienePermisos(bd, "AP.SEG-GENERALES", bdGestionSeltefen.Utilidades.dsc.idUsuario)
		' The flags are cleared after the lookup, so the screen never edits, creates or deletes,
		' whatever the user's rights are.
		p.Eliminar = False
		p.Nuevos = False
		p.Modificar = False
		Return p
	End Function


	Public Function ObtienePolizas(BackGround As Boolean, FechaInicio As Date?, FechaFin As Date?, TextoBusqueda As String) As List(Of bdGestionSeltefen.vf_polizasextendidas)
		Dim lc As List(Of bdGestionSeltefen.vf_polizasextendidas) : lc = Nothing
		Dim Contador As Integer : Contador = 0
		' Retry loop with no delay. In background mode the first three failures loop again and the
		' fourth is rethrown. In foreground mode the first failure is rethrown.
		Do
			Try
				' First throws if no enumeration has code "DUR.U". That exception falls into the
				' retry handling.
				Dim Baja = bd.enumeraciones.First(Function(x) x.Codigo = "DUR.U").idEnumeracion
				Dim lp As IQueryable(Of bdGestionSeltefen.vf_polizasextendidas) : lp = Nothing
				lp = bd.vf_polizasextendidas.AsQueryable _
					.Where(Function(x) x.FechaBaja = Nothing And x.idDuracion = Baja And x.FechaVencimiento < Today)
				If TextoBusqueda <> "" Then
					' The string predicate is applied through System.Linq.Dynamic's Where, with
					' search terms joined by "and".
					Dim predicado As String = tsWPF.Utilidades.Varias.GeneraExpresionBusqueda(TextoBusqueda, _CamposBusquedaNumericos, _CamposBusquedaAlfabeticos, Nothing, Nothing, "and")
					lp = lp.Where(predicado)
				End If
				If FechaInicio.HasValue Then
					Dim FechaDesde As Date = FechaInicio.Value
					lp = lp.Where(Function(x) x.FechaAlta >= FechaDesde)
				End If
				If FechaFin.HasValue Then
					' Makes the end date inclusive. For example, FechaFin 10 March at 15:00
					' becomes the bound 11 March 00:00, so everything on 10 March passes the "<"
					' test.
					Dim FechaHasta As Date = FechaFin.Value.Date.AddDays(1)
					lp = lp.Where(Function(x) x.FechaAlta < FechaHasta)
				End If
				' Newest registration first, with ties broken by descending idPoliza.
				lc = lp.OrderByDescending(Function(x) x.FechaAlta).ThenByDescending(Function(x) x.idPoliza).ToList


				Exit Do
			Catch ex As Exception
				Contador = Contador + 1
				If BackGround Then
					If Contador > 3 Then
						Throw New Exception(ex.Message, ex)
					End If
				Else
					Throw New Exception(ex.Message, ex)
				End If
			End Try
		Loop
		Return lc
	End Function

	Private Sub ApLineas_Enlazar(Celda As EditGridCellData, Defecto As Boolean) Handles Me.Enlazar
		If gc.CurrentItem IsNot Nothing Then
			Dim idPoliza As Integer = CType(gc.CurrentItem, bdGestionSeltefen.vf_polizasextendidas).idPoliza
			AbrirAp(New ucPolizaSG(idPoliza, Nothing, Nothing), "")
		End If
	End Sub

	Private Sub UC_EjecutarAccion(sender As Object, e As DevExpress.Xpf.Bars.ItemClickEventArgs, idAccion As Integer) Handles Me.EjecutarAccion
		Try
			Select Case idAccion

				Case 1
					' An empty selection only shows a warning. Nothing is written.
					Dim lpo = gc.ElementosSeleccionados.Cast(Of bdGestionSeltefen.vf_polizasextendidas).ToList
					If lpo.Count = 0 Then
						DXMessageBox.Show("Antes debe seleccionar alguna póliza para marcarla como de baja.", "Atención")
					Else
						If Not DXSplashScreen.IsActive Then DXSplashScreen.Show(Of tsWPF.SplashScreenJalberen)(WindowStartupLocation.CenterScreen, Nothing, SplashScreenClosingMode.Default)
						DXSplashScreen.SetState("Marcando Pólizas como bajas ...")

						Dim CausaBaja As Integer = bd.enumeraciones.First(Function(x) x.Codigo = "CABA.VENCI").idEnumeracion
						Dim cu As New List(Of bdGestionSeltefen.cuentas)
						For Each pol In lpo
							' Reloads each row from the polizassg table. Policies cancelled since
							' the list was loaded are skipped.
							Dim Polizas = bd.polizassg.FirstOrDefault(Function(x) x.idPoliza = pol.idPoliza And x.FechaBaja.HasValue = False)
							If Polizas IsNot Nothing Then
								With Polizas
									.FechaBaja = Now
									.idCausaBaja = CausaBaja
								End With
								' Saved one policy at a time, so earlier policies stay cancelled
								' if a later save throws.
								bd.SaveChanges()
							End If
						Next

						DXSplashScreen.Close()
						' Reloads the list so the cancelled policies drop out of it.
						ObtienePolizasAsync(False)
					End If

			End Select
			' Closes any splash screen still open, whichever branch ran.
			If DXSplashScreen.IsActive Then DXSplashScreen.Close()
		Catch ex As Exception
			ErrorNoControladoAp(Me, ex)
			If DXSplashScreen.IsActive Then DXSplashScreen.Close()
			DXMessageBox.Show(ex.Message, "Error")
		End Try

	End Sub

	Private Sub BtBuscar_Click(sender As Object, e As RoutedEventArgs)
		ObtienePolizasAsync(False)
	End Sub
	Private Sub ucPolizasPagoUnico_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
		teBusqueda.SelectAll()
		' Enables periodic refresh once the control is on screen.
		HabilitarRefresco = True
	End Sub

	''' <summary>
	''' Async Sub is fire-and-forget: callers cannot await it, and errors are handled here. Filter
	''' values are read on the UI thread first, because WPF controls cannot be touched from the
	''' Task.Run thread.
	''' </summary>
	Public Async Sub ObtienePolizasAsync(Background As Boolean)
		Dim lc As List(Of bdGestionSeltefen.vf_polizasextendidas) : lc = New List(Of bdGestionSeltefen.vf_polizasextendidas)
		Dim FechaInicio As Date? : FechaInicio = Nothing
		Dim FechaFin As Date? : FechaFin = Nothing
		If teFechaInicio.EditValue IsNot Nothing Then FechaInicio = teFechaInicio.EditValue
		If teFechaFin.EditValue IsNot Nothing Then FechaFin = teFechaFin.EditValue
		Dim TextoBusqueda As String : TextoBusqueda = teBusqueda.Text.Trim
		Try
			If Background Then
				Me.ContenedorAplicacion.IsEnabled = False
				' The lambda assigns the captured lc. Binding resumes on the UI thread after the
				' Await.
				Await Task.Run(Sub() lc = ObtienePolizas(Background, FechaInicio, FechaFin, TextoBusqueda))
			Else
				If Not DXSplashScreen.IsActive Then DXSplashScreen.Show(Of tsWPF.SplashScreenJalberen)(WindowStartupLocation.CenterScreen, Nothing, SplashScreenClosingMode.Default)
				DXSplashScreen.SetState("Buscando Polizas ...")
				' Runs synchronously on the UI thread. With Background False, ObtienePolizas does
				' not retry.
				lc = ObtienePolizas(Background, FechaInicio, FechaFin, TextoBusqueda)
			End If

			gc.ItemsSource = lc
			Me.DataContext = lc

		Catch ex As Exception
			ErrorNoControladoAp(Me, ex)
			If DXSplashScreen.IsActive Then DXSplashScreen.Close()
			DXMessageBox.Show(ex.Message, "Error")
		Finally
			' Re-enables the container in both modes, including after an error.
			Me.ContenedorAplicacion.IsEnabled = True
			If DXSplashScreen.IsActive Then DXSplashScreen.Close()
		End Try
	End Sub
End Class
