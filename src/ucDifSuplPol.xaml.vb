' Builds a report listing what changed in a policy supplement compared with the supplement just
' before it. EstableceDCPrincipal offers a single action. When the user runs it, the handler reads
' the policy number, supplement number and new policy id from OtrosParametros and loads both
' supplements through the shared context bd. It then appends one Modificacion line through
' GenLinMod for each changed field and for each insured person added or removed. The filled record
' goes with the DIFSUPLPOL template to Informes.MuestraImpresos. bd is assigned only in ObtieneBD,
' so ObtieneBD must run before the action handler or ObtienePermisos use it.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Documents

Imports DevExpress.Xpf
Imports DevExpress.Xpf.Core
Imports DevExpress.Xpf.Bars
Imports DevExpress.Xpf.Grid
Imports DevExpress.Xpf.Docking
Imports DevExpress.Data.Filtering
Imports DevExpress.Xpf.Printing

Imports System.Linq.Dynamic.Public

Imports tsWPF
Imports tsWPF.Comun
Imports tsWPF.PrintDialog
Imports bdGestionSeltefen

Imports System.ComponentModel
Imports System.Data.Objects.SqlClient

Public Class ucDifSuplPol
	Inherits tsUserControl

	''' <summary>
	''' Context shared by every query in this control; it stays Nothing until ObtieneBD runs.
	''' </summary>
	Dim bd As gestionseltefenEntities

	Public Overrides ReadOnly Property idRegistroAplicacionActual As String
		Get
			Return "Diferencia Suplemento "
		End Get
	End Property
	Public Overrides ReadOnly Property DescripcionRegistro As String
		Get
			Return "Diferencia Suplemento "
		End Get
	End Property
	Public Overrides ReadOnly Property NombreTablaBase As String
		Get
			' An empty name means this screen is not bound to a single base table.
			Return ""
		End Get
	End Property
	Public Overrides Sub EstableceDataContextSecundarios(Optional ByVal Background As Boolean = False)

	End Sub

	Public Overrides Sub EstableceTitulo()
		CType(Me.docpanel, BaseLayoutItem).Caption = "Diferencia Suplemento "

	End Sub

	Public Overrides Sub Cargado()

	End Sub

	''' <summary>
	''' Only action 1 is handled; any other idAccion falls through the Select and does nothing.
	''' </summary>
	Private Sub ucDifSuplPol_EjecutarAccion(sender As Object, e As ItemClickEventArgs, idAccion As Integer) Handles Me.EjecutarAccion
		Select Case idAccion
			Case 1

				' Any failure below is caught at the end, closes the splash and shows the message,
				' so no report is produced. This covers a First call that finds no row, a
				' malformed OtrosParametros or a non-numeric part.
				Try
					' The IsActive check avoids opening a second splash when one is already
					' showing.
					If Not DXSplashScreen.IsActive Then DXSplashScreen.Show(Of tsWPF.SplashScreenJalberen)(WindowStartupLocation.CenterScreen)
					DXSplashScreen.SetState("Generando Informe ...")
					Using Work As New DevExpress.Spreadsheet.Workbook
					Dim idPlantilla As Integer = bd.plantillas.First(Function(x) x.Codigo = "DIFSUPLPOL").idPlantilla

					' OtrosParametros is expected as three ';'-separated parts: for example
					' "P1;3;57" gives policy number "P1", supplement 3 and new policy id 57; the
					' last two are converted implicitly to Integer.
					Dim arrAux() As String = OtrosParametros.Split(";")
					Dim cuNumPoliza As String = arrAux(0)
					Dim cuNumSuplemento As Integer = arrAux(1)
					Dim cuIdPoliza As Integer = arrAux(2)

					Dim cuPolizaNueva As vf_polizasextendidas = bd.vf_polizasextendidas.First(Function(x) x.idPoliza = cuIdPoliza)
					' The previous supplement is the same policy number with supplement minus one;
					' for supplement 3 it looks for 2, and for supplement 0 it looks for -1, finds
					' nothing and First throws.
					Dim cuPolizaAnterior As vf_polizasextendidas = bd.vf_polizasextendidas.First(Function(x) x.NumeroPoliza = cuNumPoliza And x.NumeroSuplemento = (cuNumSuplemento - 1))

					' The report receives a one-element list; both Modificacion lists are attached
					' to dif before they are filled, so later GenLinMod calls show up in the
					' report by reference.
					Dim lis As New List(Of DifPolSup)
					Dim dif As New DifPolSup

					lis.Add(dif)
					Dim cuDifPol As List(Of Modificacion) = New List(Of Modificacion)
					dif.ModEnPoliza = cuDifPol
					Dim cuDifSeg As List(Of Modificacion) = New List(Of Modificacion)
					dif.ModEnAsegurados = cuDifSeg

					dif.TomadorActual = cuPolizaNueva.Tomador
					dif.Compania = cuPolizaNueva.Compania
					dif.NumPoliza = cuPolizaNueva.NumeroPoliza
					dif.NumPropuesta = cuPolizaNueva.idPoliza.ToString
					dif.Ramo = cuPolizaNueva.Ramo
					dif.Matricula = cuPolizaNueva.Matricula
					' Pads to two digits, e.g. 3 becomes "03" while 12 stays "12".
					dif.NumSuplemento = cuPolizaNueva.NumeroSuplemento.ToString.PadLeft(2, "0")

					' The two clarification boxes are joined with a space, so two empty boxes
					' still give " ".
					dif.Aclaracion1 = teAcla1.Text & " " & teAcla2.Text

					' Dates are cut to their first ten characters of ToString, the date part when
					' the culture's short date is ten characters long.
					If cuPolizaNueva.FechaEfecto <> cuPolizaAnterior.FechaEfecto Then GenLinMod(cuDifPol, "FECHA EFECTO:", cuPolizaNueva.FechaEfecto.ToString.Substring(0, 10))

					If cuPolizaNueva.FechaVencimiento <> cuPolizaAnterior.FechaVencimiento Then GenLinMod(cuDifPol, "FECHA VENCIMIENTO:", cuPolizaNueva.FechaVencimiento.ToString.Substring(0, 10))
					If cuPolizaNueva.idDuracion <> cuPolizaAnterior.idDuracion Then
						' The report shows the enumeration description of the new value rather
						' than its numeric id.
						Dim cuDur As String = bd.enumeraciones.First(Function(x) x.idEnumeracion = cuPolizaNueva.idDuracion).Descripcion
						GenLinMod(cuDifPol, "DURACIÓN:", cuDur)
					End If

					If cuPolizaNueva.idTipoCobro <> cuPolizaAnterior.idTipoCobro Then
						Dim cuTipCob As String = bd.enumeraciones.First(Function(x) x.idEnumeracion = cuPolizaNueva.idTipoCobro).Descripcion
						GenLinMod(cuDifPol, "TIPO COBRO:", cuTipCob)
					End If

					If cuPolizaNueva.Matricula <> cuPolizaAnterior.Matricula Then GenLinMod(cuDifPol, "MATRICULA:", cuPolizaNueva.Matricula)

					If cuPolizaNueva.BienesAsegurados <> cuPolizaAnterior.BienesAsegurados Then GenLinMod(cuDifPol, "BIENES ASEGURADOS:", cuPolizaNueva.BienesAsegurados)

					' tomador
					Dim cuIdEsTom As Integer = bd.entidadespolizas.First(Function(x) x.idPoliza = cuPolizaAnterior.idPoliza And x.EsTomador).idEntidad
					' Each supplement's holder is the entity on its link row flagged EsTomador;
					' First throws if either supplement lacks one.
					Dim cuIdEsTomNuevo As Integer = bd.entidadespolizas.First(Function(x) x.idPoliza = cuPolizaNueva.idPoliza And x.EsTomador).idEntidad
					Dim cuEnt As entidades = bd.entidades.First(Function(x) x.idEntidad = cuIdEsTom)
					Dim cuEntNuv As entidades = bd.entidades.First(Function(x) x.idEntidad = cuIdEsTomNuevo)


					' Holder details are compared only when the holder entity itself changed;
					' edits to the same holder's data produce no lines here. Name, address and
					' phones come from the policy view, while sex and licence date come from the
					' entity rows.
					If cuEntNuv.idEntidad <> cuEnt.idEntidad Then
						If cuPolizaNueva.Tomador <> cuPolizaAnterior.Tomador Then GenLinMod(cuDifPol, "NOMBRE TOMADOR:", cuPolizaNueva.Tomador)
						If cuEntNuv.Sexo <> cuEnt.Sexo Then GenLinMod(cuDifPol, "SEXO TOMADOR:", cuEntNuv.Sexo)
						If cuPolizaNueva.CIFTomador <> cuPolizaAnterior.CIFTomador Then GenLinMod(cuDifPol, "CIF TOMADOR:", cuPolizaNueva.CIFTomador)
						If cuPolizaNueva.FechaNacimientoTomador <> cuPolizaAnterior.FechaNacimientoTomador Then GenLinMod(cuDifPol, "FECHA NACIMIENTO TOMADOR:", cuPolizaNueva.FechaNacimientoTomador.ToString.Substring(0, 10))
						If cuPolizaNueva.DireccionTomador <> cuPolizaAnterior.DireccionTomador Then GenLinMod(cuDifPol, "DOMICILIO TOMADOR:", cuPolizaNueva.DireccionTomador)
						If cuPolizaNueva.Telefono1Tomador <> cuPolizaAnterior.Telefono1Tomador Then GenLinMod(cuDifPol, "TELEFONO 1 TOMADOR:", cuPolizaNueva.Telefono1Tomador.ToString)
						If cuPolizaNueva.Telefono2Tomador <> cuPolizaAnterior.Telefono2Tomador Then GenLinMod(cuDifPol, "TELEFONO 2 TOMADOR:", cuPolizaNueva.Telefono2Tomador.ToString)
						If cuPolizaNueva.CodigoPostalTomador <> cuPolizaAnterior.CodigoPostalTomador Then GenLinMod(cuDifPol, "CODIGO POSTAL TOMADOR:", cuPolizaNueva.CodigoPostalTomador)
						If cuPolizaNueva.PoblacionTomador <> cuPolizaAnterior.PoblacionTomador Then GenLinMod(cuDifPol, "POBLACIÓN TOMADOR:", cuPolizaNueva.PoblacionTomador)
						If cuPolizaNueva.ProvinciaTomador <> cuPolizaAnterior.ProvinciaTomador Then GenLinMod(cuDifPol, "PROVINCIA TOMADOR:", cuPolizaNueva.ProvinciaTomador)
						If cuEntNuv.FechaExpCarnetSinHora <> cuEnt.FechaExpCarnetSinHora Then GenLinMod(cuDifPol, "FECHA CARNET TOMADOR:", cuEntNuv.FechaExpCarnetSinHora.ToString)

					End If

					If cuPolizaNueva.IBAN <> cuPolizaAnterior.IBAN Then GenLinMod(cuDifPol, "IBAN:", cuPolizaNueva.IBAN)

					' Only persons whose Observaciones do not contain "TOMADOR" are compared as
					' insured persons (one without Observaciones too).
					Dim cuenANT As List(Of entidadespolizas) = bd.entidadespolizas.Where(Function(x) x.idPoliza = cuPolizaAnterior.idPoliza And x.idEntidad <> cuIdEsTom And Not If(x.Observaciones, "").ToUpper.Contains("TOMADOR")).ToList
					Dim cuenNUE As List(Of entidadespolizas) = bd.entidadespolizas.Where(Function(x) x.idPoliza = cuPolizaNueva.idPoliza And x.idEntidad <> cuIdEsTom And Not If(x.Observaciones, "").ToUpper.Contains("TOMADOR")).ToList

					' Persons present in the old list but missing from the new one, matched by
					' idEntidad, are reported as removed, with three lines each.
					For Each cuPercAntes In cuenANT
						If Not cuenNUE.Any(Function(x) x.idEntidad = cuPercAntes.idEntidad) Then
							Dim cuEntBaj As entidades = bd.entidades.First(Function(x) x.idEntidad = cuPercAntes.idEntidad)

							GenLinMod(cuDifSeg, "NOMBRE ASEGURADO DADO DE BAJA:", cuEntBaj.RazonSocial)
							GenLinMod(cuDifSeg, "CIF ASEGURADO DADO DE BAJA:", cuEntBaj.CIF)
							GenLinMod(cuDifSeg, "OBSERVACIONES CIF ASEGURADO DADO DE BAJA:", cuPercAntes.Observaciones)
						End If
					Next

					' The reverse check: persons only in the new list are reported as added. Their
					' address, postal code, town and province come from the entity's
					' DireccionPrincipal.
					For Each cuPercNuevo In cuenNUE
						If Not cuenANT.Any(Function(x) x.idEntidad = cuPercNuevo.idEntidad) Then
							Dim cuEntAlta As entidades = bd.entidades.First(Function(x) x.idEntidad = cuPercNuevo.idEntidad)
							GenLinMod(cuDifSeg, "NOMBRE ASEGURADO NUEVO:", cuEntAlta.RazonSocial)
							GenLinMod(cuDifSeg, "SEXO ASEGURADO NUEVO:", cuEntAlta.Sexo)
							GenLinMod(cuDifSeg, "CIF ASEGURADO NUEVO:", cuEntAlta.CIF)
							GenLinMod(cuDifSeg, "FECHA NACIMIENTO ASEGURADO NUEVO:", cuEntAlta.FechaNacimientoSinHora.ToString)
							GenLinMod(cuDifSeg, "DOMICILIO ASEGURADO NUEVO:", cuEntAlta.DireccionPrincipal.Direccion)
							GenLinMod(cuDifSeg, "TELEFONO 1 ASEGURADO NUEVO:", tsl5.Extensiones.StringExtensions.NothingAVacio(cuEntAlta.Telefono1))
							GenLinMod(cuDifSeg, "TELEFONO 2 ASEGURADO NUEVO:", tsl5.Extensiones.StringExtensions.NothingAVacio(cuEntAlta.Telefono2))
							GenLinMod(cuDifSeg, "CODIGO POSTAL ASEGURADO NUEVO:", cuEntAlta.DireccionPrincipal.CodigoPostal)
							GenLinMod(cuDifSeg, "POBLACIÓN ASEGURADO NUEVO:", cuEntAlta.DireccionPrincipal.municipios.Nombre)
							GenLinMod(cuDifSeg, "PROVINCIA ASEGURADO NUEVO:", cuEntAlta.DireccionPrincipal.ProvinciaTmp)
							GenLinMod(cuDifSeg, "FECHA CARNET ASEGURADO NUEVO:", cuEntAlta.FechaExpCarnetSinHora.ToString)
							GenLinMod(cuDifSeg, "OBSERVACIONES ASEGURADO NUEVO:", cuPercNuevo.Observaciones)

						End If
					Next


					' The splash is closed only after the report has been handed over; on error
					' the Catch closes it instead.
					Informes.MuestraImpresos(bd, idPlantilla, lis, GrupoDocumentos, CType(dm.DockController, DockController))
					If DXSplashScreen.IsActive Then DXSplashScreen.Close()
					End Using
				Catch ex As Exception
					If DXSplashScreen.IsActive Then DXSplashScreen.Close()
					DXMessageBox.Show(ex.Message, "Atención")
				End Try


		End Select


	End Sub

	''' <summary>
	''' Appends the entry before setting its fields, so an exception while setting them would leave
	''' a partly filled entry in the list. Errors are shown here and not rethrown, so the caller
	''' keeps generating.
	''' </summary>
	Private Sub GenLinMod(lisModPol As List(Of Modificacion), Concepto As String, ValorNuevo As String)
		Try
			Dim mod1 As Modificacion = New Modificacion

			lisModPol.Add(mod1)
			mod1.Concepto = Concepto
			mod1.ValorNuevo = ValorNuevo
		Catch ex As Exception
			If DXSplashScreen.IsActive Then DXSplashScreen.Close()
			DXMessageBox.Show(ex.Message, "Atención")
		End Try

	End Sub


	''' <summary>
	''' Fills the host's action list with the single action 1 and preselects it, so the user can run
	''' the generation without choosing.
	''' </summary>
	Public Overrides Function EstableceDCPrincipal(Optional ByVal Background As Boolean = False, Optional ByVal FuerzaNuevo As Boolean = False, Optional ByVal Refrescar As Boolean = False) As EstadosAplicacion
		Dim lis As New List(Of Accion)
		lis.Add(New Accion With {.idAccion = 1, .Descripcion = "GENERAR DIFERENCIAS"})

		ContenedorAplicacion.cbAcciones.ItemsSource = lis
		ContenedorAplicacion.beAcciones.EditValue = lis.First.idAccion

		Return EstadosAplicacion.Inicio
	End Function

	Public Overrides Function ObtieneBD() As Object
		bd = gestionseltefenEntities.NuevoContexto(False, False, True, Nothing, True, Nothing)

		Return bd
	End Function
	Public Overrides Function ObtienePermisos() As tsWPF.Permisos
		' Permissions are read for the current user under "AP.SEG-GENERALES" using bd; deleting
		' and creating records are then always turned off, since this screen only generates a
		' report.
		ObtienePermisos = Utilidades.ObtienePermisos(bd, "AP.SEG-GENERALES", Utilidades.dsc.idUsuario)
		ObtienePermisos.Eliminar = False
		ObtienePermisos.Nuevos = False
	End Function
End Class
