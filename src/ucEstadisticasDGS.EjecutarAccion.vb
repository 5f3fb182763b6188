' Builds a yearly premium statistics workbook when the control's action 1 fires, starting from an
' xlsx template stored in the database and using the year typed in teAño. Receipts from
' vf_recibosextendidos and agrario policies for that year are loaded once into memory, split by
' whether the holder's CIF passes EsCIFValido, and summed into life, non-life and TR-type volumes.
' Those lists and totals then feed ObtieneDatosEstDGS and the Genera… helpers, which fill the
' sheets "VOLUMEN TOTAL", "COMPAÑÍAS V.T.", "COMPAÑÍAS N.P.", "RAMOS" and "CC.AA.". The shared
' fields idAgSevilla, idAgAntequera, idTRE, idTRES, idTREX, idCobroCia, RamosVida and lCias are
' all assigned before the first helper call. The workbook is then recalculated and offered through
' a save dialog.
Imports DevExpress.Spreadsheet
Imports DevExpress.Utils
Imports DevExpress.Utils.Extensions
Imports DevExpress.Xpf.Bars
Imports DevExpress.Xpf.Core
Imports DevExpress.Xpf.Spreadsheet
Imports Microsoft.Win32
Imports tsWPF
Imports tsl5.Extensiones

Partial Public Class ucEstadisticasDGS
	Inherits tsUserControl

	''' <summary>
	''' Only idAccion 1 is handled; any other value matches no Case and the event does nothing.
	''' </summary>
	Private Sub ucEstadisticasDGS_EjecutarAccion(sender As Object, e As ItemClickEventArgs, idAccion As Integer) Handles Me.EjecutarAccion
		Select Case idAccion
			Case 1

				Try
					' The splash is opened only if none is active. It is closed before the save
					' dialog and again in the Catch, so neither the dialog nor an error message is
					' hidden behind it.
					If Not DXSplashScreen.IsActive Then DXSplashScreen.Show(Of SplashScreenJalberen)()
					DXSplashScreen.SetState("Generando Informe ...")

					' The Using block disposes the workbook on every exit path, including an
					' exception raised anywhere below.
					Using oWorkBook As New DevExpress.Spreadsheet.Workbook

					' First throws if no template has code "ESTDGS". That exception lands in the
					' Catch and is shown to the user, like every other failure in this block.
					Dim b() As Byte = bd.plantillas.First(Function(x) x.Codigo = "ESTDGS").ficheros.Fichero
					oWorkBook.LoadDocument(b, DevExpress.Spreadsheet.DocumentFormat.Xlsx)

					' CInt throws on empty or non-numeric text, so an invalid year aborts the
					' report before any query runs.
					Dim anyo As Integer = CInt(teAño.Text)

					' These code lookups also use First, so each referenced agent or enumeration
					' must exist or the whole report fails.
					idAgSevilla = bd.agentes.First(Function(x) x.Codigo = "1").idAgente
					idAgAntequera = bd.agentes.First(Function(x) x.Codigo = "2").idAgente
					idTRE = bd.enumeraciones.First(Function(x) x.Codigo = "TRC.E").idEnumeracion
					idTRES = bd.enumeraciones.First(Function(x) x.Codigo = "TRC.ES").idEnumeracion
					idTREX = bd.enumeraciones.First(Function(x) x.Codigo = "TRC.EX").idEnumeracion
					idCobroCia = bd.enumeraciones.First(Function(x) x.Codigo = "TIPP.CIA").idEnumeracion

					' Because AndAlso binds tighter than OrElse, a receipt qualifies when
					' FechaBaja is Nothing and one of two cases holds. Either it was invoiced in
					' anyo and has an agent, or its FechaEfecto falls in anyo and its idTipoPago
					' equals idCobroCia. For example, an uninvoiced receipt effective in anyo with
					' that payment type is kept, while the same receipt with another payment type
					' is dropped.
					Dim lRecibos = bd.vf_recibosextendidos _
															.Where(Function(x) x.FechaBaja Is Nothing AndAlso
																								 (x.FechaFacturacion IsNot Nothing AndAlso
																								 x.FechaFacturacion.Value.Year = anyo AndAlso
																								 x.idAgente.HasValue OrElse
																								 x.FechaEfecto.Year = anyo And
																								 (x.idTipoPago IsNot Nothing AndAlso
																								 x.idTipoPago = idCobroCia))).ToList

					' The two predicates are exact complements, so each receipt lands in exactly
					' one list. Later totals add both sides to cover the full set.
					Dim lRecibosSinCIF = lRecibos.Where(Function(x) Not x.CIFTomador.EsCIFValido).ToList
					Dim lRecibosConCIF = lRecibos.Where(Function(x) x.CIFTomador.EsCIFValido).ToList

					' The Include calls load the agent addresses, companies and entidades1
					' addresses together with the policies. After ToList, the entidades1.CIF reads
					' below work on the in-memory list.
					Dim lPolizas = bd.polizasagrario _
														.Include("agentes.direcciones").Include("companias").Include("entidades1.direcciones1") _
														.Where(Function(x) x.anoContable IsNot Nothing AndAlso
																							 x.anoContable = anyo).ToList

					' Policies are split by their entidades1 CIF the same way receipts were split
					' by CIFTomador.
					Dim lPolizasSinCIF = lPolizas.Where(Function(x) Not x.entidades1.CIF.EsCIFValido).ToList
					Dim lPolizasConCIF = lPolizas.Where(Function(x) x.entidades1.CIF.EsCIFValido).ToList

					' Life branches are identified by their enumeraciones1 description starting
					' with "VIDA". Everything not in this list is treated as non-life in the sums
					' below.
					RamosVida = bd.ramos.Where(Function(x) x.enumeraciones1.Descripcion.StartsWith("VIDA")).Select(Function(X) X.idRamo).ToList
					lCias = bd.companias.ToList

					' LINQ Sum never returns Nothing for a sequence, even an empty one, where it
					' gives 0. That is why the .Value reads further down cannot fail on these
					' nullable totals.
					Dim dbVolPPVSinCIF, dbVolPPVConCIF As Double?
					Dim dbVolPPNoVSinCIF, dbVolPPNoVConCIF As Double
					Dim dbVolTRVSinCIF, dbVolTRVConCIF, dbVolTRSinCIF, dbVolTRConCIF, dbVolAgrarioSinCIF, dbVolAgrarioConCIF, dbVolTRNoVSinCIF, dbVolTRNoVConCIF As Double?

					dbVolPPVSinCIF = lRecibosSinCIF.Where(Function(x) RamosVida.Contains(x.idRamo)).Sum(Function(x) x.PrimaNeta)
					dbVolPPVConCIF = lRecibosConCIF.Where(Function(x) RamosVida.Contains(x.idRamo)).Sum(Function(x) x.PrimaNeta)
					' Non-life premium is all receipts plus all agrario policy premiums minus the
					' life receipts. For example, receipts 1000, of which 300 are life, plus
					' policies 200, gives 1000 + 200 − 300 = 900.
					dbVolPPNoVSinCIF = lRecibosSinCIF.Sum(Function(x) x.PrimaNeta) + lPolizasSinCIF.Sum(Function(x) x.primaComercialNeta) - dbVolPPVSinCIF
					dbVolPPNoVConCIF = lRecibosConCIF.Sum(Function(x) x.PrimaNeta) + lPolizasConCIF.Sum(Function(x) x.primaComercialNeta) - dbVolPPVConCIF
					' TR volumes count receipts whose idTipo is any of the three TRC enumerations.
					' The life variant additionally requires a ramo in RamosVida.
					dbVolTRVSinCIF = lRecibosSinCIF.Where(Function(x) (x.idTipo = idTRE Or x.idTipo = idTRES Or x.idTipo = idTREX) And RamosVida.Contains(x.idRamo)).Sum(Function(x) x.PrimaNeta)
					dbVolTRVConCIF = lRecibosConCIF.Where(Function(x) (x.idTipo = idTRE Or x.idTipo = idTRES Or x.idTipo = idTREX) And RamosVida.Contains(x.idRamo)).Sum(Function(x) x.PrimaNeta)
					dbVolTRSinCIF = lRecibosSinCIF.Where(Function(x) x.idTipo = idTRE Or x.idTipo = idTRES Or x.idTipo = idTREX).Sum(Function(x) x.PrimaNeta)
					dbVolTRConCIF = lRecibosConCIF.Where(Function(x) x.idTipo = idTRE Or x.idTipo = idTRES Or x.idTipo = idTREX).Sum(Function(x) x.PrimaNeta)
					dbVolAgrarioSinCIF = lPolizasSinCIF.Sum(Function(x) x.primaComercialNeta)
					dbVolAgrarioConCIF = lPolizasConCIF.Sum(Function(x) x.primaComercialNeta)
					' Agrario policies are added to the TR side as well. For example, TR 400 plus
					' agrario 200 minus TR life 150 gives a non-life TR of 450.
					dbVolTRNoVSinCIF = dbVolTRSinCIF + dbVolAgrarioSinCIF - dbVolTRVSinCIF
					dbVolTRNoVConCIF = dbVolTRConCIF + dbVolAgrarioConCIF - dbVolTRVConCIF

					' The same receipt and policy lists give three aggregates: the overall one,
					' the "SEVILLA" one and the "ANTEQUERA" one. Company 0 and a Nothing province
					' list mean no company or province filter.
					Dim gesDGS As DatosEstDGS = ObtieneDatosEstDGS(lRecibos, lPolizas, "", 0, Nothing)
					Dim gesDGSSev As DatosEstDGS = ObtieneDatosEstDGS(lRecibos, lPolizas, "SEVILLA", 0, Nothing)
					Dim gesDGSAnt As DatosEstDGS = ObtieneDatosEstDGS(lRecibos, lPolizas, "ANTEQUERA", 0, Nothing)

					' Rows 5, 6 and 7 receive Sevilla, Antequera and the overall figures, in the
					' same column order. A missing sheet name in the template throws here.
					Dim hojaA = oWorkBook.Worksheets("VOLUMEN TOTAL")
					With hojaA
						.Cells("C5").NumberFormat = "#,##0.00 ""€"""
						.Cells("C5").Value = gesDGSSev.PrimasDevengadasPF

						.Cells("D5").NumberFormat = "#,##0.00 ""€"""
						.Cells("D5").Value = gesDGSSev.PrimasDevengadasPJ

						' The quoted "%" is a literal suffix, so Excel does not scale the value by
						' 100. A percentage shows exactly as stored, e.g. 12.5 displays as 12.50
						' %.
						.Cells("E5").NumberFormat = "#,##0.00 ""%"""
						.Cells("E5").Value = gesDGSSev.PorcentajeVidaTotal

						.Cells("F5").NumberFormat = "#,##0.00 ""%"""
						.Cells("F5").Value = gesDGSSev.PorcentajeNoVidaTotal

						.Cells("G5").NumberFormat = "#,##0.00 ""€"""
						.Cells("G5").Value = gesDGSSev.RedPropiaPF

						.Cells("H5").NumberFormat = "#,##0.00 ""€"""
						.Cells("H5").Value = gesDGSSev.RedPropiaPJ

						.Cells("I5").NumberFormat = "#,##0.00 ""€"""
						.Cells("I5").Value = gesDGSSev.ColaboradoresExternosPF

						.Cells("J5").NumberFormat = "#,##0.00 ""€"""
						.Cells("J5").Value = gesDGSSev.ColaboradoresExternosPJ

						.Cells("K5").NumberFormat = "#,##0.00 ""€"""
						.Cells("K5").Value = gesDGSSev.OtrosCorredoresPF

						.Cells("L5").NumberFormat = "#,##0.00 ""€"""
						.Cells("L5").Value = gesDGSSev.OtrosCorredoresPJ

						.Cells("M5").NumberFormat = "#,##0.00 ""€"""
						.Cells("M5").Value = gesDGSSev.CoberturaInmediataPF

						.Cells("N5").NumberFormat = "#,##0.00 ""€"""
						.Cells("N5").Value = gesDGSSev.CoberturaInmediataPJ

						.Cells("O5").NumberFormat = "#,##0.00 ""€"""
						.Cells("O5").Value = gesDGSSev.SinCoberturaInmediataPF

						.Cells("P5").NumberFormat = "#,##0.00 ""€"""
						.Cells("P5").Value = gesDGSSev.SinCoberturaInmediataPJ

						.Cells("C6").NumberFormat = "#,##0.00 ""€"""
						.Cells("C6").Value = gesDGSAnt.PrimasDevengadasPF

						.Cells("D6").NumberFormat = "#,##0.00 ""€"""
						.Cells("D6").Value = gesDGSAnt.PrimasDevengadasPJ

						.Cells("E6").NumberFormat = "#,##0.00 ""%"""
						.Cells("E6").Value = gesDGSAnt.PorcentajeVidaTotal

						.Cells("F6").NumberFormat = "#,##0.00 ""%"""
						.Cells("F6").Value = gesDGSAnt.PorcentajeNoVidaTotal

						.Cells("G6").NumberFormat = "#,##0.00 ""€"""
						.Cells("G6").Value = gesDGSAnt.RedPropiaPF

						.Cells("H6").NumberFormat = "#,##0.00 ""€"""
						.Cells("H6").Value = gesDGSAnt.RedPropiaPJ

						.Cells("I6").NumberFormat = "#,##0.00 ""€"""
						.Cells("I6").Value = gesDGSAnt.ColaboradoresExternosPF

						.Cells("J6").NumberFormat = "#,##0.00 ""€"""
						.Cells("J6").Value = gesDGSAnt.ColaboradoresExternosPJ

						.Cells("K6").NumberFormat = "#,##0.00 ""€"""
						.Cells("K6").Value = gesDGSAnt.OtrosCorredoresPF

						.Cells("L6").NumberFormat = "#,##0.00 ""€"""
						.Cells("L6").Value = gesDGSAnt.OtrosCorredoresPJ

						.Cells("M6").NumberFormat = "#,##0.00 ""€"""
						.Cells("M6").Value = gesDGSAnt.CoberturaInmediataPF

						.Cells("N6").NumberFormat = "#,##0.00 ""€"""
						.Cells("N6").Value = gesDGSAnt.CoberturaInmediataPJ

						.Cells("O6").NumberFormat = "#,##0.00 ""€"""
						.Cells("O6").Value = gesDGSAnt.SinCoberturaInmediataPF

						.Cells("P6").NumberFormat = "#,##0.00 ""€"""
						.Cells("P6").Value = gesDGSAnt.SinCoberturaInmediataPJ

						.Cells("C7").NumberFormat = "#,##0.00 ""€"""
						.Cells("C7").Value = gesDGS.PrimasDevengadasPF

						.Cells("D7").NumberFormat = "#,##0.00 ""€"""
						.Cells("D7").Value = gesDGS.PrimasDevengadasPJ

						.Cells("E7").NumberFormat = "#,##0.00 ""%"""
						.Cells("E7").Value = gesDGS.PorcentajeVidaTotal

						.Cells("F7").NumberFormat = "#,##0.00 ""%"""
						.Cells("F7").Value = gesDGS.PorcentajeNoVidaTotal

						.Cells("G7").NumberFormat = "#,##0.00 ""€"""
						.Cells("G7").Value = gesDGS.RedPropiaPF

						.Cells("H7").NumberFormat = "#,##0.00 ""€"""
						.Cells("H7").Value = gesDGS.RedPropiaPJ

						.Cells("I7").NumberFormat = "#,##0.00 ""€"""
						.Cells("I7").Value = gesDGS.ColaboradoresExternosPF

						.Cells("J7").NumberFormat = "#,##0.00 ""€"""
						.Cells("J7").Value = gesDGS.ColaboradoresExternosPJ

						.Cells("K7").NumberFormat = "#,##0.00 ""€"""
						.Cells("K7").Value = gesDGS.OtrosCorredoresPF

						.Cells("L7").NumberFormat = "#,##0.00 ""€"""
						.Cells("L7").Value = gesDGS.OtrosCorredoresPJ

						.Cells("M7").NumberFormat = "#,##0.00 ""€"""
						.Cells("M7").Value = gesDGS.CoberturaInmediataPF

						.Cells("N7").NumberFormat = "#,##0.00 ""€"""
						.Cells("N7").Value = gesDGS.CoberturaInmediataPJ

						.Cells("O7").NumberFormat = "#,##0.00 ""€"""
						.Cells("O7").Value = gesDGS.SinCoberturaInmediataPF

						.Cells("P7").NumberFormat = "#,##0.00 ""€"""
						.Cells("P7").Value = gesDGS.SinCoberturaInmediataPJ


						'HOJA Nueva Producción

						.Cells("A14").NumberFormat = "#,##0 """""
						' Row 14 holds new-production figures from the overall aggregate only. The
						' entity count uses an integer format with thousands separators.
						.Cells("A14").Value = gesDGS.NumeroEntidadesNuevaProduccion

						.Cells("C14").NumberFormat = "#,##0.00 ""€"""
						.Cells("C14").Value = gesDGS.PrimasDevengadasNuevaProduccionPF

						.Cells("D14").NumberFormat = "#,##0.00 ""€"""
						.Cells("D14").Value = gesDGS.PrimasDevengadasNuevaProduccionPJ

						.Cells("E14").NumberFormat = "#,##0.00 ""%"""
						.Cells("E14").Value = gesDGS.PorcentajeVidaNuevaProduccion

						.Cells("F14").NumberFormat = "#,##0.00 ""%"""
						.Cells("F14").Value = gesDGS.PorcentajeNoVidaNuevaProduccion

						.Cells("G14").NumberFormat = "#,##0.00 ""€"""
						.Cells("G14").Value = gesDGS.RedPropiaNuevaProduccionPF

						.Cells("H14").NumberFormat = "#,##0.00 ""€"""
						.Cells("H14").Value = gesDGS.RedPropiaNuevaProduccionPJ

						.Cells("I14").NumberFormat = "#,##0.00 ""€"""
						.Cells("I14").Value = gesDGS.ColaboradoresExternosNuevaProduccionPF

						.Cells("J14").NumberFormat = "#,##0.00 ""€"""
						.Cells("J14").Value = gesDGS.ColaboradoresExternosNuevaProduccionPJ

						.Cells("K14").NumberFormat = "#,##0.00 ""€"""
						.Cells("K14").Value = gesDGS.OtrosCorredoresNuevaProduccionPF

						.Cells("L14").NumberFormat = "#,##0.00 ""€"""
						.Cells("L14").Value = gesDGS.OtrosCorredoresNuevaProduccionPJ

						.Cells("M14").NumberFormat = "#,##0.00 ""€"""
						.Cells("M14").Value = gesDGS.CoberturaInmediataNuevaProduccionPF

						.Cells("N14").NumberFormat = "#,##0.00 ""€"""
						.Cells("N14").Value = gesDGS.CoberturaInmediataNuevaProduccionPJ

						.Cells("O14").NumberFormat = "#,##0.00 ""€"""
						.Cells("O14").Value = gesDGS.SinCoberturaInmediataNuevaProduccionPF

						.Cells("P14").NumberFormat = "#,##0.00 ""€"""
						.Cells("P14").Value = gesDGS.SinCoberturaInmediataNuevaProduccionPJ

					End With

					' One aggregate is computed per company id collected in gesDGS.idsCias, so
					' only companies present in the overall result get a row.
					Dim lDatos As New List(Of DatosEstDGS)

					For Each iCiaC In gesDGS.idsCias
						lDatos.Add(ObtieneDatosEstDGS(lRecibos, lPolizas, "", iCiaC, Nothing))
					Next

					' Sorting by Compañia fixes the row order. The same row number then describes
					' the same company on both company sheets, starting at row 5.
					lDatos = lDatos.OrderBy(Function(x) x.Compañia).ToList

					Dim nLinea = 5
					For Each gesDGSC As DatosEstDGS In lDatos
						GeneraLineaDECia(oWorkBook.Worksheets("COMPAÑÍAS V.T."), nLinea, gesDGSC)
						GeneraLineaDECiaNP(oWorkBook.Worksheets("COMPAÑÍAS N.P."), nLinea, gesDGSC)
						nLinea += 1
					Next

					Dim hojaB = oWorkBook.Worksheets("RAMOS")

					' RAMOS rows 7 to 13 take branch groups 1 to 7, and row 14 takes the agrario
					' policies. Rows 18 to 29 take groups 12 to 23 with the non-life totals.
					GeneraLineaDeRamos(hojaB, 7, lRecibos, 1, dbVolPPNoVSinCIF, dbVolPPNoVConCIF, dbVolTRNoVSinCIF.Value, dbVolTRNoVConCIF.Value)
					GeneraLineaDeRamos(hojaB, 8, lRecibos, 2, dbVolPPNoVSinCIF, dbVolPPNoVConCIF, dbVolTRNoVSinCIF.Value, dbVolTRNoVConCIF.Value)
					GeneraLineaDeRamos(hojaB, 9, lRecibos, 3, dbVolPPNoVSinCIF, dbVolPPNoVConCIF, dbVolTRNoVSinCIF.Value, dbVolTRNoVConCIF.Value)
					GeneraLineaDeRamos(hojaB, 10, lRecibos, 4, dbVolPPNoVSinCIF, dbVolPPNoVConCIF, dbVolTRNoVSinCIF.Value, dbVolTRNoVConCIF.Value)
					GeneraLineaDeRamos(hojaB, 11, lRecibos, 5, dbVolPPNoVSinCIF, dbVolPPNoVConCIF, dbVolTRNoVSinCIF.Value, dbVolTRNoVConCIF.Value)
					GeneraLineaDeRamos(hojaB, 12, lRecibos, 6, dbVolPPNoVSinCIF, dbVolPPNoVConCIF, dbVolTRNoVSinCIF.Value, dbVolTRNoVConCIF.Value)
					GeneraLineaDeRamos(hojaB, 13, lRecibos, 7, dbVolPPNoVSinCIF, dbVolPPNoVConCIF, dbVolTRNoVSinCIF.Value, dbVolTRNoVConCIF.Value)
					GeneraLineaDERamosAgrario(hojaB, 14, lPolizas, dbVolPPNoVSinCIF, dbVolPPNoVConCIF, dbVolTRNoVSinCIF.Value, dbVolTRNoVConCIF.Value)

					GeneraLineaDeRamos(hojaB, 18, lRecibos, 12, dbVolPPNoVSinCIF, dbVolPPNoVConCIF, dbVolTRNoVSinCIF.Value, dbVolTRNoVConCIF.Value)
					GeneraLineaDeRamos(hojaB, 19, lRecibos, 13, dbVolPPNoVSinCIF, dbVolPPNoVConCIF, dbVolTRNoVSinCIF.Value, dbVolTRNoVConCIF.Value)
					GeneraLineaDeRamos(hojaB, 20, lRecibos, 14, dbVolPPNoVSinCIF, dbVolPPNoVConCIF, dbVolTRNoVSinCIF.Value, dbVolTRNoVConCIF.Value)
					GeneraLineaDeRamos(hojaB, 21, lRecibos, 15, dbVolPPNoVSinCIF, dbVolPPNoVConCIF, dbVolTRNoVSinCIF.Value, dbVolTRNoVConCIF.Value)
					GeneraLineaDeRamos(hojaB, 22, lRecibos, 16, dbVolPPNoVSinCIF, dbVolPPNoVConCIF, dbVolTRNoVSinCIF.Value, dbVolTRNoVConCIF.Value)

					GeneraLineaDeRamos(hojaB, 23, lRecibos, 17, dbVolPPNoVSinCIF, dbVolPPNoVConCIF, dbVolTRNoVSinCIF.Value, dbVolTRNoVConCIF.Value)
					GeneraLineaDeRamos(hojaB, 24, lRecibos, 18, dbVolPPNoVSinCIF, dbVolPPNoVConCIF, dbVolTRNoVSinCIF.Value, dbVolTRNoVConCIF.Value)
					GeneraLineaDeRamos(hojaB, 25, lRecibos, 19, dbVolPPNoVSinCIF, dbVolPPNoVConCIF, dbVolTRNoVSinCIF.Value, dbVolTRNoVConCIF.Value)
					GeneraLineaDeRamos(hojaB, 26, lRecibos, 20, dbVolPPNoVSinCIF, dbVolPPNoVConCIF, dbVolTRNoVSinCIF.Value, dbVolTRNoVConCIF.Value)
					GeneraLineaDeRamos(hojaB, 27, lRecibos, 21, dbVolPPNoVSinCIF, dbVolPPNoVConCIF, dbVolTRNoVSinCIF.Value, dbVolTRNoVConCIF.Value)
					GeneraLineaDeRamos(hojaB, 28, lRecibos, 22, dbVolPPNoVSinCIF, dbVolPPNoVConCIF, dbVolTRNoVSinCIF.Value, dbVolTRNoVConCIF.Value)
					GeneraLineaDeRamos(hojaB, 29, lRecibos, 23, dbVolPPNoVSinCIF, dbVolPPNoVConCIF, dbVolTRNoVSinCIF.Value, dbVolTRNoVConCIF.Value)

					' Rows 40 and 41 take groups 24 and 25 and receive the life volumes instead of
					' the non-life ones.
					GeneraLineaDeRamos(hojaB, 40, lRecibos, 24, dbVolPPVSinCIF.Value, dbVolPPVConCIF.Value, dbVolTRVSinCIF.Value, dbVolTRVConCIF.Value)
					GeneraLineaDeRamos(hojaB, 41, lRecibos, 25, dbVolPPVSinCIF.Value, dbVolPPVConCIF.Value, dbVolTRVSinCIF.Value, dbVolTRVConCIF.Value)

					Dim hojaC = oWorkBook.Worksheets("CC.AA.")

					' Grouping provinces by ComunidadAutonoma yields each community name once,
					' taken from the first province of each group.
					Dim lcca = (bd.provincias.GroupBy(Function(x) x.ComunidadAutonoma).Select(Function(x) x.FirstOrDefault.ComunidadAutonoma)).ToList

					nLinea = 5
					For Each comunidad In lcca
						' The community's province codes are passed as the filter. Communities
						' with zero total premium are skipped without advancing nLinea, so the
						' written rows stay contiguous from row 5.
						Dim lprov = bd.provincias.Where(Function(x) x.ComunidadAutonoma = comunidad).Select(Function(x) x.CodigoProvincia).ToList
						Dim gesDGSca = ObtieneDatosEstDGS(lRecibos, lPolizas, "", 0, lprov)
						If gesDGSca.PrimasDevengadasTotal <> 0 Then
							GeneraLineaDECA(oWorkBook.Worksheets("CC.AA."), nLinea, gesDGSca)
							nLinea += 1
						End If
					Next


					' CalculateFull recalculates every formula in the template, so any totals
					' built on the cells written above are current before saving.
					oWorkBook.CalculateFull()

					If DXSplashScreen.IsActive Then DXSplashScreen.Close()

					Dim sDialog As New SaveFileDialog
					sDialog.FileName = "Estadísticas DGS.xlsx"
					sDialog.Filter = "Archivo xlsx|*.xlsx"
					sDialog.DefaultExt = ".xlsx"
					' In WPF, ShowDialog returns a nullable Boolean. Only an explicit confirmation
					' equals True, so cancelling skips both saving and opening the file.
					Dim resultado = sDialog.ShowDialog

					If resultado = True Then
						oWorkBook.SaveDocument(sDialog.FileName, DevExpress.Spreadsheet.DocumentFormat.Xlsx)
						Process.Start(sDialog.FileName)
					End If
					End Using

				Catch ex As Exception
					' Any exception from the lookups, year parsing, sheet access or saving ends
					' here. The splash is closed first, then the error is passed to
					' FuncionesDinamicas.ErrorNoControladoAp and its message is shown.
					If DXSplashScreen.IsActive Then DXSplashScreen.Close()
					FuncionesDinamicas.ErrorNoControladoAp(Me, ex)
					DXMessageBox.Show(ex.Message, "Atención")
				End Try

		End Select
	End Sub

End Class
