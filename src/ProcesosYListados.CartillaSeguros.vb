' Builds an insurance summary report for one entity. It asks for a company and a date range, then
' gathers that entity's receipts and claims from the database. Receipts are matched by the tax ID
' of the entity and of the entities related to it in either direction, grouped by policy number,
' and tallied into paid, cancelled, pending and company-collected totals. Collective policies are
' added after that. A single header object holding everything is passed to the report viewer under
' a fixed template. A splash screen stays up while the report is built and is closed on success
' and on error.
Imports System.Data.Objects.SqlClient
Imports DevExpress.Xpf.Core
Imports DevExpress.Xpf.Docking
Imports bd = bdGestionSeltefen
Imports ts = tsWPF
Imports tsb = tsWPF.Comun
Imports dev = DevExpress.Xpf.Core
Imports Cambios = ProcesosEIAC_V6
Imports System.Security.Cryptography

Partial Public Class ProcesosYListados

#Region "Informes"
    ''' <summary>
    ''' Cartilla de seguros
    ''' </summary>
    Public Shared Sub CartillaSeguros(ByVal bd As bd.gestionseltefenEntities, ByVal idEntidad As Integer, ByVal GrupoDocumentos As DocumentGroup)
        Try

            ' Sentinel entry with id 0, listed first. Later checks treat 0, or no value, as "no
            ' company filter".
            Dim todas As New bd.companias() With {.idCompania = 0, .Nombre = "** TODAS **"}
            Dim listaCias = bd.companias.Where(Function(x) x.FechaBaja.HasValue = False).OrderBy(Function(x) x.Nombre).ToList
            Dim lCias As New List(Of bd.companias)
            lCias.Add(todas)
            lCias.AddRange(listaCias)
            ' The dialog opens with the range set to one year ago through today.
            Dim cias = New dxwIntervaloFechasCia(lCias, Today.AddYears(-1), Today, "Introduzca Datos", True, True, True, 0)
            If cias.ShowDialog = True Then


                Dim idCia = cias.idCia
                ' The splash screen is shown only if one is not already active. It is closed
                ' before the report is displayed, and in the Catch block.
                If Not dev.DXSplashScreen.IsActive Then dev.DXSplashScreen.Show(Of ts.SplashScreenJalberen)(System.Windows.WindowStartupLocation.CenterScreen, Nothing, SplashScreenClosingMode.Default)
                dev.DXSplashScreen.SetState("Generando Informe ...")
                Dim dPeriodoInicio = cias.FechaInicial.Value
                Dim dPeriodoFin = cias.FechaFinal.Value

                Dim Lista = New List(Of bd.CartillaSeguroGenerales)
                Dim consultaCartilla As New bd.CartillaSeguroGenerales

                ' The report data source is a list holding exactly this one header object. It is
                ' filled through the reference after being added, so the order of these steps does
                ' not matter.
                Lista.Add(consultaCartilla)

                ' First throws if the entity id does not exist. The Catch block then shows the
                ' exception message.
                Dim entidad = bd.entidades.First(Function(x) x.idEntidad = idEntidad)
                consultaCartilla.Rso = entidad.RazonSocial
                consultaCartilla.Cif = entidad.CIF
                consultaCartilla.Cia = If(idCia.HasValue AndAlso idCia.Value > 0, "Pólizas de la Cía. " & bd.companias.First(Function(x) x.idCompania = idCia.Value).Nombre & " de:", "Pólizas de:")

                Dim lPolizasEntidad As New List(Of bd.PolizaGeneral)
                ' Enumeration ids are looked up by code, and a missing code throws. tipoPolCA
                ' excludes receipts with that cancellation cause. tipoPolCI and tipoPolFA decide
                ' which totals a receipt goes into.
                Dim tipoPolCA = bd.enumeraciones.First(Function(x) x.Codigo = "CABA.SUST").idEnumeracion
                Dim tipoPolCI = bd.enumeraciones.First(Function(x) x.Codigo = "TIPP.CIA").idEnumeracion
                Dim tipoPolFA = bd.enumeraciones.First(Function(x) x.Codigo = "TIPP.FAE").idEnumeracion
                consultaCartilla.PolizasEntidad = lPolizasEntidad

                ' Duplicate tax IDs do no harm, because the list is only used with Contains.
                Dim CIFEntidadrelacionadas As New List(Of String)
                CIFEntidadrelacionadas.Add(entidad.CIF)
                Dim CIFrelacionadas = entidad.entidadesrelacionadas.Select(Function(x) x.entidades1.CIF).ToList
                Dim CIFrelacionadasAsegurado = entidad.entidadesrelacionadas1.Select(Function(x) x.entidades.CIF).ToList
                CIFEntidadrelacionadas.AddRange(CIFrelacionadas)
                CIFEntidadrelacionadas.AddRange(CIFrelacionadasAsegurado)

                Dim recibos As List(Of IGrouping(Of String, bd.vf_recibosextendidos)) = New List(Of IGrouping(Of String, bd.vf_recibosextendidos))
                Dim PolCA As List(Of IGrouping(Of String, bd.vf_polagrextendidas))

                ' The two queries differ only in the company filter.
                If idCia.HasValue AndAlso idCia <> 0 Then
                    ' Keeps receipts in the date range whose cancellation cause is either absent
                    ' or different from tipoPolCA. Grouping by policy number makes each group one
                    ' policy.
                    recibos = bd.vf_recibosextendidos.Where(Function(x) x.idCompania = idCia AndAlso CIFEntidadrelacionadas.Contains(x.CIFTomador) AndAlso x.FechaEfecto >= dPeriodoInicio AndAlso x.FechaEfecto <= dPeriodoFin AndAlso (x.idCausaBaja Is Nothing OrElse Not x.idCausaBaja Is Nothing AndAlso x.idCausaBaja <> CType(tipoPolCA, Integer))).OrderBy(Function(x) x.NumeroPoliza).GroupBy(Function(x) x.NumeroPoliza).ToList
                Else
                    recibos = bd.vf_recibosextendidos.Where(Function(x) CIFEntidadrelacionadas.Contains(x.CIFTomador) AndAlso x.FechaEfecto >= dPeriodoInicio AndAlso x.FechaEfecto <= dPeriodoFin AndAlso (x.idCausaBaja Is Nothing OrElse Not x.idCausaBaja Is Nothing AndAlso x.idCausaBaja <> CType(tipoPolCA, Integer))).OrderBy(Function(x) x.NumeroPoliza).GroupBy(Function(x) x.NumeroPoliza).ToList
                End If

                ' The number of groups equals the number of distinct policy numbers.
                consultaCartilla.NumDePolizas = recibos.Count
                For Each g In recibos.ToList
                    Dim pol As New bd.PolizaGeneral
                    Dim ListaSiniestros = New List(Of bd.SiniestroGeneral)
                    lPolizasEntidad.Add(pol)
                    pol.NumeroPoliza = g.Key
                    ' Branch and company come from the first receipt. GroupBy never produces empty
                    ' groups, so g(0) always exists.
                    pol.Ramo = g(0).Ramo
                    pol.Compañia = g(0).Compania
                    Dim listaRecibosPoliza As List(Of bd.ReciboPoliza) = New List(Of bd.ReciboPoliza)
                    pol.RecibosPolizas = listaRecibosPoliza
                    pol.SiniestrosEntidad = ListaSiniestros

                    Dim idCiaPoliza = g(0).idCompania
                    ' Claims are matched on policy number plus the first receipt's company, so
                    ' equal numbers at different companies stay apart.
                    Dim listaSiniestro = bd.siniestros.Where(Function(x) x.polizassg.NumeroPoliza = pol.NumeroPoliza AndAlso x.polizassg.idCompania = idCiaPoliza).ToList

                    For Each siniestro In listaSiniestro

                        Dim Culpab As String = ""

                        ' Any idCulpa other than 237 is labelled CONTRARIO.
                        If siniestro.idCulpa = 237 Then
                            Culpab = "ASEGURADO"
                        Else
                            Culpab = "CONTRARIO"
                        End If

                        ListaSiniestros.Add(New bd.SiniestroGeneral With {.DescripcionSiniestro = siniestro.DescripcionSiniestro?.ToUpper(), .IdSiniestro = siniestro.idSiniestro, .RefCompania = siniestro.ReferenciaCompania, .DanoCliente = siniestro.DanosCliente?.ToUpper(), .DanoContrario = siniestro.DanosContrario?.ToUpper(), .Culpabilidad = Culpab.ToUpper(), .FechaSiniestro = siniestro.FechaAccidente?.ToString("dd/MM/yyyy")})
                    Next
                    ' Receipts are listed in order of effective date.
                    For Each rg In g.OrderBy(Function(x) x.FechaEfecto).ToList

                        ' This query runs once per receipt. First throws if the policy row is
                        ' missing.
                        Dim polizaSg = bd.polizassg.First(Function(x) x.idPoliza = rg.idPoliza)
                        Dim rp As New bd.ReciboPoliza()
                        listaRecibosPoliza.Add(rp)
                        rp.BienesAsegurados = rg.BienesAsegurados
                        rp.FechaEfecto = rg.FechaEfecto
                        rp.FechaVencimiento = rg.FechaVencimiento
                        rp.Importe = rg.TotalRecibo.Value
                        rp.Matricula = rg.Matricula
                        rp.TipoPago = rg.IBANoTipoPago
                        ' A missing duration shows as "DESCONOCIDA". Otherwise the enumeration's
                        ' description is used.
                        rp.Duracion = If(polizaSg.idDuracion Is Nothing, "DESCONOCIDA", bd.enumeraciones.First(Function(x) x.idEnumeracion = polizaSg.idDuracion).Descripcion)
                        If rg.FechaPago IsNot Nothing Then
                            rp.FechaPago = rg.FechaPago.Value
                            consultaCartilla.TotalPagados += rg.TotalRecibo
                        End If
                        rp.CausaBaja = rg.CausaBaja
                        If rg.FechaBaja IsNot Nothing Then
                            rp.FechaBaja = rg.FechaBaja.Value
                            consultaCartilla.TotalAnulados += rg.TotalRecibo
                        End If

                        ' A receipt with neither a cancellation date nor a payment date counts as
                        ' unpaid unless its payment type is tipoPolFA. For example, no dates and
                        ' type tipoPolCI gives True; a receipt that has a payment date gives
                        ' False.
                        Dim bNoPagado As Boolean? = If(rg.FechaBaja IsNot Nothing OrElse rg.FechaPago IsNot Nothing, False, rg.idTipoPago <> tipoPolFA)
                        Dim bVencido As Boolean? = rg.idTipoPago <> tipoPolCI

                        ' Pending needs an unpaid receipt whose type is not tipoPolCI. Unpaid
                        ' tipoPolCI receipts go to TotalCia instead, so no receipt reaches both
                        ' totals.
                        If bNoPagado AndAlso bVencido Then
                            consultaCartilla.TotalPendiente += rg.TotalRecibo
                        End If

                        ' True only for a receipt with no dates whose type is tipoPolCI.
                        Dim bPagado As Boolean? = If(rg.FechaBaja IsNot Nothing OrElse rg.FechaPago IsNot Nothing, False, rg.idTipoPago = tipoPolCI)

                        If bPagado AndAlso rg.idTipoPago = tipoPolCI Then
                            consultaCartilla.TotalCia += rg.TotalRecibo
                        End If

                    Next
                Next

                ' Polizas Colectivos
                If idCia.HasValue AndAlso idCia <> 0 Then
                    ' Collective policies are matched on the insured's tax ID and policy date,
                    ' with no cancellation filter. Rows are grouped by policy code.
                    PolCA = bd.vf_polagrextendidas.Where(Function(x) x.idCia = idCia AndAlso CIFEntidadrelacionadas.Contains(x.CIFAsegurado) AndAlso x.fechaPoliza >= dPeriodoInicio AndAlso x.fechaPoliza <= dPeriodoFin).GroupBy(Function(x) x.poliza).ToList
                Else
                    PolCA = bd.vf_polagrextendidas.Where(Function(x) CIFEntidadrelacionadas.Contains(x.CIFAsegurado) AndAlso x.fechaPoliza >= dPeriodoInicio AndAlso x.fechaPoliza <= dPeriodoFin).GroupBy(Function(x) x.poliza).ToList
                End If
                ' Adds the collective policies to the count of individual policies already stored.
                consultaCartilla.NumDePolizas += PolCA.Count
                For Each g In PolCA

                    Dim pol As New bd.PolizaGeneral
                    lPolizasEntidad.Add(pol)
                    pol.NumeroPoliza = g.Key
                    ' For collective policies, the branch comes from the plan line description.
                    pol.Ramo = g(0).PlanLineaDescripcion
                    pol.Compañia = g(0).Compania
                    Dim listaRecibosPoliza As List(Of bd.ReciboPoliza) = New List(Of bd.ReciboPoliza)
                    pol.RecibosPolizas = listaRecibosPoliza
                    For Each rg In g.OrderBy(Function(x) x.fechaPoliza).ToList

                        Dim rp As New bd.ReciboPoliza()
                        listaRecibosPoliza.Add(rp)

                        ' Each collective row is shown with its policy date as both effective and
                        ' payment date. Its amount charged to the policyholder is always added to
                        ' TotalPagados.
                        rp.FechaEfecto = rg.fechaPoliza.Value
                        rp.FechaVencimiento = Nothing
                        rp.Importe = rg.aCargoTomador.Value
                        rp.Matricula = ""
                        rp.TipoPago = ""
                        rp.Duracion = ""

                        rp.FechaPago = rg.fechaPoliza.Value
                        consultaCartilla.TotalPagados += rg.aCargoTomador
                        rp.CausaBaja = ""
                        rp.FechaBaja = ""

                    Next
                Next

                ' The splash screen closes before the viewer opens, so it does not cover the
                ' report.
                If dev.DXSplashScreen.IsActive Then dev.DXSplashScreen.Close()

                ' The template is looked up by code. First throws if it is absent.
                Dim plantilla As Integer = bd.plantillas.First(Function(x) x.Codigo = "CARSEGGER2").idPlantilla

                ' Passes the single-element list, which the template reads as one header with
                ' nested policies, receipts and claims.
                Informes.MuestraImpresos(bd, plantilla, Lista, GrupoDocumentos, tsb.dm.DockController)
            End If

        Catch ex As Exception
            ' Closes any active splash screen first, so the error message is not hidden behind it.
            If dev.DXSplashScreen.IsActive Then dev.DXSplashScreen.Close()
            dev.DXMessageBox.Show(ex.Message, "Atención")
        End Try
    End Sub


#End Region

End Class
