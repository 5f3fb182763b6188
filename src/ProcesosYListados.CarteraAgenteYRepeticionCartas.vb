' Two report actions: an Excel list of one agent's receipts over a date range, and one merged PDF
' that reprints the stored letters of receipt managements of a given type. Both open a
' date-interval dialog and reopen it until the user cancels or sets both dates. They then show a
' splash screen while querying the entity context that the Using block owns. The Excel path
' projects receipts into a list, derives rounded amounts in memory and writes a new workbook; the
' letter path filters managements by the policyholder's contact data and joins their files. The
' result is opened with Process.Start, and any exception closes the splash, is logged and is shown
' in a message box.
Imports System.Data.Entity
Imports System.Data.Objects
Imports System.IO
Imports System.Windows.Documents
Imports bdGestionSeltefen
Imports DevExpress.Docs
Imports DevExpress.Office
Imports DevExpress.Spreadsheet
Imports DevExpress.XtraPrinting
Imports DevExpress.XtraReports.UI
Imports GestionSeltefen.Comun
Imports tsl5
Imports tsl5.Extensiones.Extensiones_ObjectSet
Imports tsl5.Extensiones.StringExtensions
Imports tsl5.funciones_generales
Imports tsWPF
Imports tsWPF.Utilidades.Varias
Imports TSpdfUtils
Imports DevExpress.Mvvm.Native
Imports ProcesosEIAC_V5.funcion_comun
Imports ProcesosEIAC_V5.Extensiones.Extension_clases

Partial Public Class ProcesosYListados


	''' <summary>
	''' Función que genera el listado de la Cartera de un agente, para un intervalo de fechas.
	''' </summary>
	Public Shared Sub GeneraExcelCarteraAgenteEF(idAgente As Integer)

		Try

			Using bd As New bdGestionSeltefen.gestionseltefenEntities

			' The dialog starts with the whole previous calendar year, January 1 to December 31.
			Dim finicial As Date? = New Date(Now.Year - 1, 1, 1)
			Dim ffinal As Date? = New Date(Now.Year - 1, 12, 31)

			Dim dd As New dxwIntervaloFechas(finicial, ffinal, "Introduzca intervalo de Fechas", False, False)
			Dim resdd As Boolean? = dd.ShowDialog


			' A fresh dialog is shown again while the user accepts with a date left empty; a
			' cancel ends the loop with resdd False.
			Do Until resdd = False OrElse (dd.FechaInicial IsNot Nothing And dd.FechaFinal IsNot Nothing)
				dd = New dxwIntervaloFechas(finicial, ffinal, "Introduzca intervalo de Fechas", False, False)
				resdd = dd.ShowDialog
			Loop

			If resdd Then

				finicial = dd.FechaInicial
				ffinal = dd.FechaFinal

				DevExpress.Xpf.Core.DXSplashScreen.Show(Of SplashScreenJalberen)(startupLocation:=Windows.WindowStartupLocation.CenterScreen)
				DevExpress.Xpf.Core.DXSplashScreen.SetState("Generando Listado ...")

				' Receipts of this agent whose effect date falls between the chosen dates, both
				' ends included, and whose linked enumeration has ValorNumerico1 equal to 1; the
				' query runs only at the ToList below.
				Dim [to] = From x In bd.recibos Where x.idAgente = idAgente AndAlso (x.FechaEfecto >= finicial AndAlso x.FechaEfecto <= ffinal) AndAlso x.enumeraciones1.ValorNumerico1 = 1
				Dim datos = (From x In [to]
							 Select New With {.NumeroPoliza = x.polizassg.NumeroPoliza, .FechaEfecto = x.FechaEfecto, .NumeroRecibo = x.NumeroRecibo, .FechaVencimiento = x.FechaVencimiento, .PrimaNeta = x.PrimaNeta.Value, .BonificacionORecargo = x.BonificacionORecargo.Value, .Consorcio = x.Consorcio.Value, .Impuestos = x.Impuesto.Value, .TotalRecibo = x.TotalRecibo.Value, .Comision = x.BaseComisionAgente.Value, .ComisionAgente = x.ComisionAgente.Value}).ToList

				' Rounding is done on the in-memory list, to two decimals and away from zero, so
				' 10.125 becomes 10.13 and not 10.12. TotalReciboAntesComision subtracts the
				' commission base, not ComisionAgente: 120.50 minus a base of 20.25 gives 100.25.
				Dim exportacion = (From ll In datos
								   Select New With {.NumeroPoliza = ll.NumeroPoliza, .FechaEfecto = ll.FechaEfecto, .NumeroRecibo = ll.NumeroRecibo, .FechaVencimiento = ll.FechaVencimiento, .PrimaNetaBonificada = Math.Round((ll.PrimaNeta + ll.BonificacionORecargo), 2, MidpointRounding.AwayFromZero), .Consorcio = ll.Consorcio, .Impuestos = ll.Impuestos, .TotalRecibo = ll.TotalRecibo, .TotalReciboAntesComision = Math.Round(ll.TotalRecibo - ll.Comision, 2, MidpointRounding.AwayFromZero), .ComisionAgente = ll.ComisionAgente}).ToList

				' The name carries the start and end years, as in Cartera-year-year.xlsx, inside
				' the temporary folder.
				Dim nombrefichero As String = ObtieneFicheroNoExistente(RutaTemporal, "Cartera-" & dd.FechaInicial.Value.Year.ToString & "-" & dd.FechaFinal.Value.Year.ToString, "xlsx")

				' The workbook holds the rows made for it: net premium with its bonus or surcharge, total less the commission base.
				IEnumerableAExcel(exportacion, nombrefichero)

				Process.Start(nombrefichero)

				DevExpress.Xpf.Core.DXSplashScreen.Close()

			End If
			End Using


		Catch ex As Exception

			' The splash is closed only if it is showing, because the failure may happen before it
			' opens.
			If DevExpress.Xpf.Core.DXSplashScreen.IsActive Then DevExpress.Xpf.Core.DXSplashScreen.Close()
			ErrorNoControladoAP("GeneraExcelLiquidadoAgentesEF", ex)
			DevExpress.Xpf.Core.DXMessageBox.Show(ex.Message, "Error")

		End Try

	End Sub

	''' <summary>
	''' The four public entry points differ only in the management type they pass to RepiteCarta:
	''' Considerar, Imperativo, Impago or Devuelto.
	''' </summary>
	Public Shared Sub RepiteCartaRemesa()
		RepiteCarta(TipoGestionEnum.Considerar)

	End Sub

	Public Shared Sub RepiteCartaImperativo()
		RepiteCarta(TipoGestionEnum.Imperativo)

	End Sub

	Public Shared Sub RepiteCartaBaja()
		RepiteCarta(TipoGestionEnum.Impago)

	End Sub

	Public Shared Sub RepiteCartaDevueltos()
		RepiteCarta(TipoGestionEnum.Devuelto)

	End Sub

	Private Shared Sub RepiteCarta(TipoGeneracion As TipoGestionEnum)

		Try

			Using bd As New bdGestionSeltefen.gestionseltefenEntities


			' Both ends of the range default to today.
			Dim finicial As Date? = Date.Today
			Dim ffinal As Date? = Date.Today

			Dim dd As New dxwIntervaloFechas(finicial, ffinal, "Introduzca intervalo de Fechas", False, False)
			Dim resdd As Boolean? = dd.ShowDialog


			Do Until resdd = False OrElse (dd.FechaInicial IsNot Nothing And dd.FechaFinal IsNot Nothing)
				dd = New dxwIntervaloFechas(finicial, ffinal, "Introduzca intervalo de Fechas", False, False)
				resdd = dd.ShowDialog
			Loop

			If resdd Then

				DevExpress.Xpf.Core.DXSplashScreen.Show(Of SplashScreenJalberen)(startupLocation:=Windows.WindowStartupLocation.CenterScreen)
				DevExpress.Xpf.Core.DXSplashScreen.SetState("Generando Listado ...")

				finicial = dd.FechaInicial.Value.Date
				' The end becomes midnight after the last chosen day, and the query uses a strict
				' less-than. A range of one single day therefore covers every time within that
				' day.
				ffinal = dd.FechaFinal.Value.Date.AddDays(1)

				Dim gestionesGW As List(Of bdGestionSeltefen.gestionesrecibos) = (From x In bd.gestionesrecibos Where x.Fecha >= finicial AndAlso x.Fecha < ffinal AndAlso x.Tipo = TipoGeneracion).ToList

				'Para cada gestión, si el tomador no tiene teléfono móvil válido y tiene dirección postal, añadimos su pdf a la lista de bytes.
				Dim lbytes As New List(Of Byte())

				For Each gestion As gestionesrecibos In gestionesGW
					' AndAlso stops at the first failed test, so direcciones is checked for
					' Nothing before its postal code, municipality and address line are read.
					If gestion.recibos.polizassg.EntidadPolizaTomador.Telefono1.EsNumeroTelefonoMovilEspañolValido = False AndAlso gestion.recibos.polizassg.EntidadPolizaTomador.Telefono2.EsNumeroTelefonoMovilEspañolValido = False Then

						If gestion.recibos.polizassg.EntidadPolizaTomador.direcciones IsNot Nothing AndAlso gestion.recibos.polizassg.EntidadPolizaTomador.direcciones.CodigoPostal.NothingAVacio <> "" AndAlso gestion.recibos.polizassg.EntidadPolizaTomador.direcciones.municipios IsNot Nothing AndAlso gestion.recibos.polizassg.EntidadPolizaTomador.direcciones.Direccion.NothingAVacio <> "" Then

							lbytes.Add(gestion.ficheros.Fichero)

						End If

					End If
				Next

				' The merged file gets a random name. When no management qualifies, nothing is
				' written or opened and no message is shown.
				Dim nombrefichero As String = ObtieneFicheroAleatorio("pdf")
				'Unimos todos los pdf de la lista de lbytes.
				If lbytes.Count > 0 Then

					pdf.UnePdfs(lbytes.Select(Function(x) New MemoryStream(x)).ToArray, nombrefichero, True, True, Nothing, True)

					Process.Start(nombrefichero)

				End If
			End If
			End Using

			' Closing here, after the Using block, covers the cancelled dialog as well as the case
			' with no letters.
			If DevExpress.Xpf.Core.DXSplashScreen.IsActive Then DevExpress.Xpf.Core.DXSplashScreen.Close()

		Catch ex As Exception

			If DevExpress.Xpf.Core.DXSplashScreen.IsActive Then DevExpress.Xpf.Core.DXSplashScreen.Close()
			ErrorNoControladoAP("GeneraExcelLiquidadoAgentesEF", ex)
			DevExpress.Xpf.Core.DXMessageBox.Show(ex.Message, "Error")

		End Try

	End Sub

End Class
