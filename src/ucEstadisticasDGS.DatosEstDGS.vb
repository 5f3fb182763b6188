' Builds one DatosEstDGS snapshot of premium, policy, company and commission figures from a list
' of receipts (vf_recibosextendidos) and a list of agricultural policies (polizasagrario). The
' data flows through one pass: first both inputs are split into PF and PJ lists by whether the
' policyholder CIF passes EsCIFValido, then they are narrowed by office, company and province, and
' finally every figure is computed from those four lists and their new-production subsets. Each
' figure comes in a total, PF and PJ variant. It relies on class members defined elsewhere in the
' partial class: lCias, bd, RamosVida, idAgSevilla, idAgAntequera, idCobroCia, idTRE, idTRES and
' idTREX.
Imports bdGestionSeltefen
Imports tsl5.Extensiones.StringExtensions

Partial Public Class ucEstadisticasDGS
    Inherits tsWPF.tsUserControl

#Region " Funciones para el calculo de datos "

    ''' <summary>
    ''' Oficina "SEVILLA" or "ANTEQUERA" restricts the data to that office, and any other value
    ''' keeps everything. An idCia of 0 or less keeps every company. Provincias Nothing keeps every
    ''' province, but an empty list matches nothing. Most money figures are rounded to two decimals
    ''' with MidpointRounding.AwayFromZero, so a value ending exactly in 5 at the third decimal
    ''' rounds up in magnitude.
    ''' </summary>
    Friend Function ObtieneDatosEstDGS(ByVal lr As List(Of vf_recibosextendidos), ByVal lpa As List(Of polizasagrario), Optional ByVal Oficina As String = "", Optional ByVal idCia As Integer = 0, Optional ByVal Provincias As List(Of String) = Nothing) As DatosEstDGS
        Try
            Dim resultado As New DatosEstDGS

            ' The lr* lists hold receipts and the lp* lists hold agricultural policies. The pf
            ' suffix means the CIF fails EsCIFValido and the pj suffix means it passes, so each
            ' input splits into two disjoint lists.
            Dim lrpf As List(Of vf_recibosextendidos)
            Dim lrpj As List(Of vf_recibosextendidos)
            Dim lppf As List(Of polizasagrario)
            Dim lppj As List(Of polizasagrario)

            Select Case Oficina
                Case "SEVILLA"
                    ' Receipts are assigned to an office by their own Oficina field. SEVILLA takes
                    ' every receipt that is not marked ANTEQUERA.
                    lrpf = lr.Where(Function(X) Not X.CIFTomador.EsCIFValido AndAlso X.Oficina <> "ANTEQUERA").ToList
                    lrpj = lr.Where(Function(X) X.CIFTomador.EsCIFValido AndAlso X.Oficina <> "ANTEQUERA").ToList
                    ' Agricultural policies are assigned to an office by their agent's postal code
                    ' instead. SEVILLA gets policies whose agent has no address, has a null postal
                    ' code, or has a code not starting with "29". OrElse short-circuits, so
                    ' direcciones is only read when idDireccion has a value.
                    lppf = lpa.Where(Function(X) Not X.entidades1.CIF.EsCIFValido AndAlso ((Not X.agentes.idDireccion.HasValue OrElse X.agentes.direcciones.CodigoPostal Is Nothing) OrElse Not X.agentes.direcciones.CodigoPostal.StartsWith("29"))).ToList
                    lppj = lpa.Where(Function(X) X.entidades1.CIF.EsCIFValido AndAlso ((Not X.agentes.idDireccion.HasValue OrElse X.agentes.direcciones.CodigoPostal Is Nothing) OrElse Not X.agentes.direcciones.CodigoPostal.StartsWith("29"))).ToList
                Case "ANTEQUERA"
                    lrpf = lr.Where(Function(X) Not X.CIFTomador.EsCIFValido AndAlso X.Oficina = "ANTEQUERA").ToList
                    lrpj = lr.Where(Function(X) X.CIFTomador.EsCIFValido AndAlso X.Oficina = "ANTEQUERA").ToList
                    ' This condition is the exact complement of the SEVILLA one, so each
                    ' agricultural policy lands in exactly one of the two offices. For example, an
                    ' agent with postal code "29200" goes to ANTEQUERA, and one with no address
                    ' goes to SEVILLA.
                    lppf = lpa.Where(Function(X) Not X.entidades1.CIF.EsCIFValido AndAlso (X.agentes.idDireccion.HasValue AndAlso Not X.agentes.direcciones.CodigoPostal Is Nothing AndAlso X.agentes.direcciones.CodigoPostal.StartsWith("29"))).ToList
                    lppj = lpa.Where(Function(X) X.entidades1.CIF.EsCIFValido AndAlso (X.agentes.idDireccion.HasValue AndAlso Not X.agentes.direcciones.CodigoPostal Is Nothing AndAlso X.agentes.direcciones.CodigoPostal.StartsWith("29"))).ToList
                Case Else
                    lrpf = lr.Where(Function(X) Not X.CIFTomador.EsCIFValido).ToList
                    lrpj = lr.Where(Function(X) X.CIFTomador.EsCIFValido).ToList
                    lppf = lpa.Where(Function(x) Not x.entidades1.CIF.EsCIFValido).ToList
                    lppj = lpa.Where(Function(x) x.entidades1.CIF.EsCIFValido).ToList
            End Select

            ' Both the company and province filters run on the office-split lists, so the filters
            ' combine. Receipts are matched on idCompania and agricultural policies on idCia.
            If idCia > 0 Then
                lrpf = lrpf.Where(Function(X) X.idCompania = idCia).ToList
                lrpj = lrpj.Where(Function(X) X.idCompania = idCia).ToList
                lppf = lppf.Where(Function(X) X.idCia = idCia).ToList
                lppj = lppj.Where(Function(X) X.idCia = idCia).ToList

                ' First throws if lCias has no entry for idCia, so the id must exist there. The
                ' lookup runs twice, once for the name and once for the DGS code. A missing code
                ' becomes an empty string through NothingAVacio.
                resultado.Compañia = lCias.First(Function(x) x.idCompania = idCia).Nombre
                resultado.CodigoDGS = lCias.First(Function(x) x.idCompania = idCia).CodigoDGS.NothingAVacio
            Else
                resultado.Compañia = "TODAS"
            End If

            ' Receipts are matched on their own idProvincia code. A receipt whose province is not
            ' in the list drops out.
            If Not Provincias Is Nothing Then
                lrpf = lrpf.Where(Function(X) Provincias.Contains(X.idProvincia)).ToList
                lrpj = lrpj.Where(Function(X) Provincias.Contains(X.idProvincia)).ToList
                ' Agricultural policies are matched on the province of their agent's address. When
                ' a province list is given, a policy whose agent has no address matches no province,
                ' and an agent with an address must have a province.
                lppf = lppf.Where(Function(X) X.agentes.idDireccion.HasValue AndAlso Provincias.Contains(X.agentes.direcciones.provincias2.CodigoProvincia)).ToList
                lppj = lppj.Where(Function(X) X.agentes.idDireccion.HasValue AndAlso Provincias.Contains(X.agentes.direcciones.provincias2.CodigoProvincia)).ToList

                ' Only the first province in the list decides ComunidadAutonoma. With an empty
                ' list, ComunidadAutonoma is left unset and every list filtered above is already
                ' empty. The Count check keeps First from throwing on an unmatched empty-string
                ' lookup.
                Dim sProvincia As String = Provincias.FirstOrDefault
                If Provincias.Count > 0 Then
                    resultado.ComunidadAutonoma = bd.provincias.First(Function(x) x.CodigoProvincia = sProvincia).ComunidadAutonoma
                End If
            Else
                resultado.ComunidadAutonoma = "TODAS"
            End If

            ' The PF and PJ lists are disjoint, so these unions rebuild the full filtered sets.
            ' Union also drops any elements that compare equal.
            Dim lrt As List(Of vf_recibosextendidos) = lrpf.Union(lrpj).ToList
            Dim lp As List(Of polizasagrario) = lppf.Union(lppj).ToList

            ' Receipts are counted once per distinct CiaNumeroPoliza, while each agricultural
            ' policy row counts as one policy. For example, 3 receipts of policy A, 2 of policy B
            ' and 4 agricultural policies give 2 + 4 = 6.
            resultado.NumeroPolizas = lrt.GroupBy(Function(x) x.CiaNumeroPoliza).Count + lp.Count

            resultado.NumeroPolizasPF = lrpf.GroupBy(Function(x) x.CiaNumeroPoliza).Count + lppf.Count
            resultado.NumeroPolizasPJ = lrpj.GroupBy(Function(x) x.CiaNumeroPoliza).Count + lppj.Count

            ' These are the distinct company ids taken from receipts and from agricultural
            ' policies. Value throws on a null id, so every record is expected to carry one.
            Dim ids1() As Integer = lrt.GroupBy(Function(x) x.idCompania).Select(Function(x) x.First().idCompania.Value).ToArray
            Dim ids2() As Integer = lp.GroupBy(Function(x) x.idCia).Select(Function(x) x.First().idCia.Value).ToArray

            ' Companies are counted without double-counting. For example, with ids1 = {1,2} and
            ' ids2 = {2,5}, idsCias is {1,2,5} and NumeroEntidadesTotal is 2 + 1 = 3.
            resultado.idsCias = ids1.Union(ids2.Except(ids1).ToArray).ToArray
            resultado.NumeroEntidadesTotal = ids1.Count + ids2.Except(ids1).Count

            ' Accrued premiums add the receipts' PrimaNeta to the agricultural primaComercialNeta.
            ' Both are nullable and read with Value, so a null value throws and is rethrown by the
            ' Catch.
            resultado.PrimasDevengadasTotal = Math.Round(lrt.Sum(Function(x) x.PrimaNeta.Value) + lp.Sum(Function(x) x.primaComercialNeta.Value), 2, MidpointRounding.AwayFromZero)
            resultado.PrimasDevengadasPF = Math.Round(lrpf.Sum(Function(x) x.PrimaNeta.Value) + lppf.Sum(Function(x) x.primaComercialNeta.Value), 2, MidpointRounding.AwayFromZero)
            resultado.PrimasDevengadasPJ = Math.Round(lrpj.Sum(Function(x) x.PrimaNeta.Value) + lppj.Sum(Function(x) x.primaComercialNeta.Value), 2, MidpointRounding.AwayFromZero)

            ' Life premiums come from receipts alone, selected by whether idRamo is in RamosVida.
            ' Agricultural policies never count as life and are added to non-life further down.
            resultado.PrimasVida = Math.Round(lrt.Where(Function(x) RamosVida.Contains(x.idRamo.Value)).Sum(Function(x) x.PrimaNeta.Value), 2, MidpointRounding.AwayFromZero)
            resultado.PrimasVidaPF = Math.Round(lrpf.Where(Function(x) RamosVida.Contains(x.idRamo.Value)).Sum(Function(x) x.PrimaNeta.Value), 2, MidpointRounding.AwayFromZero)
            resultado.PrimasVidaPJ = Math.Round(lrpj.Where(Function(x) RamosVida.Contains(x.idRamo.Value)).Sum(Function(x) x.PrimaNeta.Value), 2, MidpointRounding.AwayFromZero)
            ' Every life share here, including the PF and PJ ones, is a percentage of
            ' PrimasDevengadasTotal. For example, PF life of 30 out of a total of 200 gives 15.
            resultado.PorcentajeVidaTotal = Math.Round((resultado.PrimasVida * 100) / resultado.PrimasDevengadasTotal, 2, MidpointRounding.AwayFromZero)
            resultado.PorcentajeVidaPF = Math.Round((resultado.PrimasVidaPF * 100) / resultado.PrimasDevengadasTotal, 2, MidpointRounding.AwayFromZero)
            resultado.PorcentajeVidaPJ = Math.Round((resultado.PrimasVidaPJ * 100) / resultado.PrimasDevengadasTotal, 2, MidpointRounding.AwayFromZero)

            ' Non-life premiums are the receipts outside RamosVida plus all agricultural premiums.
            ' As a result, life plus non-life adds up to the accrued total before rounding.
            resultado.PrimasNoVida = Math.Round(lrt.Where(Function(x) Not RamosVida.Contains(x.idRamo.Value)).Sum(Function(x) x.PrimaNeta.Value) + lp.Sum(Function(x) x.primaComercialNeta.Value), 2, MidpointRounding.AwayFromZero)
            resultado.PrimasNoVidaPF = Math.Round(lrpf.Where(Function(x) Not RamosVida.Contains(x.idRamo.Value)).Sum(Function(x) x.PrimaNeta.Value) + lppf.Sum(Function(x) x.primaComercialNeta.Value), 2, MidpointRounding.AwayFromZero)
            resultado.PrimasNoVidaPJ = Math.Round(lrpj.Where(Function(x) Not RamosVida.Contains(x.idRamo.Value)).Sum(Function(x) x.PrimaNeta.Value) + lppj.Sum(Function(x) x.primaComercialNeta.Value), 2, MidpointRounding.AwayFromZero)
            resultado.PorcentajeNoVidaTotal = Math.Round((resultado.PrimasNoVida * 100) / resultado.PrimasDevengadasTotal, 2, MidpointRounding.AwayFromZero)
            resultado.PorcentajeNoVidaPF = Math.Round((resultado.PrimasNoVidaPF * 100) / resultado.PrimasDevengadasTotal, 2, MidpointRounding.AwayFromZero)
            resultado.PorcentajeNoVidaPJ = Math.Round((resultado.PrimasNoVidaPJ * 100) / resultado.PrimasDevengadasTotal, 2, MidpointRounding.AwayFromZero)

            ' Own-network premiums are those whose agent is idAgSevilla or idAgAntequera. This
            ' test applies to both receipts and agricultural policies.
            resultado.RedPropiaTotal = Math.Round(lrt.Where(Function(x) x.idAgente = idAgSevilla OrElse x.idAgente = idAgAntequera).Sum(Function(x) x.PrimaNeta.Value) + lp.Where(Function(x) x.idAgente = idAgSevilla OrElse x.idAgente = idAgAntequera).Sum(Function(x) x.primaComercialNeta.Value), 2, MidpointRounding.AwayFromZero)
            resultado.RedPropiaPF = Math.Round(lrpf.Where(Function(x) x.idAgente = idAgSevilla OrElse x.idAgente = idAgAntequera).Sum(Function(x) x.PrimaNeta.Value) + lppf.Where(Function(x) x.idAgente = idAgSevilla OrElse x.idAgente = idAgAntequera).Sum(Function(x) x.primaComercialNeta.Value), 2, MidpointRounding.AwayFromZero)
            resultado.RedPropiaPJ = Math.Round(lrpj.Where(Function(x) x.idAgente = idAgSevilla OrElse x.idAgente = idAgAntequera).Sum(Function(x) x.PrimaNeta.Value) + lppj.Where(Function(x) x.idAgente = idAgSevilla OrElse x.idAgente = idAgAntequera).Sum(Function(x) x.primaComercialNeta.Value), 2, MidpointRounding.AwayFromZero)

            ' External collaborators are not summed directly; they are the accrued premiums minus
            ' the own-network premiums, both already rounded. For example, 1000.00 - 640.25 gives
            ' 359.75.
            resultado.ColaboradoresExternosTotal = Math.Round(resultado.PrimasDevengadasTotal - resultado.RedPropiaTotal, 2, MidpointRounding.AwayFromZero)
            resultado.ColaboradoresExternosPF = Math.Round(resultado.PrimasDevengadasPF - resultado.RedPropiaPF, 2, MidpointRounding.AwayFromZero)
            resultado.ColaboradoresExternosPJ = Math.Round(resultado.PrimasDevengadasPJ - resultado.RedPropiaPJ, 2, MidpointRounding.AwayFromZero)

            ' The other-brokers figures are always reported as zero.
            resultado.OtrosCorredoresTotal = 0
            resultado.OtrosCorredoresPF = 0
            resultado.OtrosCorredoresPJ = 0

            ' Immediate coverage counts receipts whose payment type is missing or differs from
            ' idCobroCia. Agricultural policies are never included here, so their whole premium
            ' falls into SinCoberturaInmediata through the subtraction below.
            resultado.CoberturaInmediataTotal = Math.Round(lrt.Where(Function(x) Not (x.idTipoPago.HasValue AndAlso x.idTipoPago = idCobroCia)).Sum(Function(x) x.PrimaNeta.Value), 2, MidpointRounding.AwayFromZero)
            resultado.CoberturaInmediataPF = Math.Round(lrpf.Where(Function(x) Not (x.idTipoPago.HasValue AndAlso x.idTipoPago = idCobroCia)).Sum(Function(x) x.PrimaNeta.Value), 2, MidpointRounding.AwayFromZero)
            resultado.CoberturaInmediataPJ = Math.Round(lrpj.Where(Function(x) Not (x.idTipoPago.HasValue AndAlso x.idTipoPago = idCobroCia)).Sum(Function(x) x.PrimaNeta.Value), 2, MidpointRounding.AwayFromZero)

            resultado.SinCoberturaInmediataTotal = Math.Round(resultado.PrimasDevengadasTotal - resultado.CoberturaInmediataTotal, 2, MidpointRounding.AwayFromZero)
            resultado.SinCoberturaInmediataPF = Math.Round(resultado.PrimasDevengadasPF - resultado.CoberturaInmediataPF, 2, MidpointRounding.AwayFromZero)
            resultado.SinCoberturaInmediataPJ = Math.Round(resultado.PrimasDevengadasPJ - resultado.CoberturaInmediataPJ, 2, MidpointRounding.AwayFromZero)

            ' New production is the receipts whose idTipo is idTRE, idTRES or idTREX. These are
            ' deferred queries, so they are re-evaluated over lrt, lrpf and lrpj each time they
            ' are summed below.
            Dim lrNP As IEnumerable(Of vf_recibosextendidos) = lrt.Where(Function(x) x.idTipo = idTRE OrElse x.idTipo = idTRES OrElse x.idTipo = idTREX)
            Dim lrpfNP As IEnumerable(Of vf_recibosextendidos) = lrpf.Where(Function(x) x.idTipo = idTRE OrElse x.idTipo = idTRES OrElse x.idTipo = idTREX) 'nuevas altas pf
            Dim lrpjNP As IEnumerable(Of vf_recibosextendidos) = lrpj.Where(Function(x) x.idTipo = idTRE OrElse x.idTipo = idTRES OrElse x.idTipo = idTREX) 'nuevas altas pj

            ' Every company in ids2 that has no new-production receipt is added to the count, so
            ' all agricultural policies' companies count as new production.
            Dim idsNPf() As Integer = lrNP.GroupBy(Function(x) x.idCompania).Select(Function(x) x.First().idCompania.Value).ToArray

            resultado.NumeroEntidadesNuevaProduccion = idsNPf.Count + ids2.Except(idsNPf).Count

            ' As in the new-production premiums below, every agricultural policy in the PF or PJ
            ' list counts as new production, whatever its type.
            resultado.NumeroPolizasNPPF = lrpfNP.GroupBy(Function(x) x.CiaNumeroPoliza).Count + lppf.Count
            resultado.NumeroPolizasNPPJ = lrpjNP.GroupBy(Function(x) x.CiaNumeroPoliza).Count + lppj.Count

            resultado.PrimasDevengadasNuevaProduccion = Math.Round(lrNP.Sum(Function(x) x.PrimaNeta.Value) + lp.Sum(Function(x) x.primaComercialNeta.Value), 2, MidpointRounding.AwayFromZero)
            resultado.PrimasDevengadasNuevaProduccionPF = Math.Round(lrpfNP.Sum(Function(x) x.PrimaNeta.Value) + lppf.Sum(Function(x) x.primaComercialNeta.Value), 2, MidpointRounding.AwayFromZero)
            resultado.PrimasDevengadasNuevaProduccionPJ = Math.Round(lrpjNP.Sum(Function(x) x.PrimaNeta.Value) + lppj.Sum(Function(x) x.primaComercialNeta.Value), 2, MidpointRounding.AwayFromZero)

            ' These are rounded locals used only as numerators for the new-production shares. They
            ' are not stored in resultado.
            Dim wPrimaVida As Double = Math.Round(lrNP.Where(Function(x) RamosVida.Contains(x.idRamo.Value)).Sum(Function(x) x.PrimaNeta.Value), 2, MidpointRounding.AwayFromZero)
            Dim wPrimaVidaPF As Double = Math.Round(lrpfNP.Where(Function(x) RamosVida.Contains(x.idRamo.Value)).Sum(Function(x) x.PrimaNeta.Value), 2, MidpointRounding.AwayFromZero)
            Dim wPrimaVidaPJ As Double = Math.Round(lrpjNP.Where(Function(x) RamosVida.Contains(x.idRamo.Value)).Sum(Function(x) x.PrimaNeta.Value), 2, MidpointRounding.AwayFromZero)
            ' wPrimaVida is a Double, so this division is floating-point. An empty new-production
            ' set gives 0/0, which yields NaN instead of raising an exception.
            resultado.PorcentajeVidaNuevaProduccion = Math.Round((wPrimaVida * 100) / resultado.PrimasDevengadasNuevaProduccion, 2, MidpointRounding.AwayFromZero)
            resultado.PorcentajeVidaNuevaProduccionPF = Math.Round((wPrimaVidaPF * 100) / resultado.PrimasDevengadasNuevaProduccion, 2, MidpointRounding.AwayFromZero)
            resultado.PorcentajeVidaNuevaProduccionPJ = Math.Round((wPrimaVidaPJ * 100) / resultado.PrimasDevengadasNuevaProduccion, 2, MidpointRounding.AwayFromZero)

            Dim wPrimaNoVida As Double = Math.Round(lrNP.Where(Function(x) Not RamosVida.Contains(x.idRamo.Value)).Sum(Function(x) x.PrimaNeta.Value) + lp.Sum(Function(x) x.primaComercialNeta.Value), 2, MidpointRounding.AwayFromZero)
            Dim wPrimaNoVidaPF As Double = Math.Round(lrpfNP.Where(Function(x) Not RamosVida.Contains(x.idRamo.Value)).Sum(Function(x) x.PrimaNeta.Value) + lppf.Sum(Function(x) x.primaComercialNeta.Value), 2, MidpointRounding.AwayFromZero)
            Dim wPrimaNoVidaPJ As Double = Math.Round(lrpjNP.Where(Function(x) Not RamosVida.Contains(x.idRamo.Value)).Sum(Function(x) x.PrimaNeta.Value) + lppj.Sum(Function(x) x.primaComercialNeta.Value), 2, MidpointRounding.AwayFromZero)

            ' As the life shares above, the PF and PJ non-life new-production shares are divided
            ' by the overall new-production premiums.
            resultado.PorcentajeNoVidaNuevaProduccion = Math.Round((wPrimaNoVida * 100) / resultado.PrimasDevengadasNuevaProduccion, 2, MidpointRounding.AwayFromZero)
            resultado.PorcentajeNoVidaNuevaProduccionPF = Math.Round((wPrimaNoVidaPF * 100) / resultado.PrimasDevengadasNuevaProduccion, 2, MidpointRounding.AwayFromZero)
            resultado.PorcentajeNoVidaNuevaProduccionPJ = Math.Round((wPrimaNoVidaPJ * 100) / resultado.PrimasDevengadasNuevaProduccion, 2, MidpointRounding.AwayFromZero)

            ' This uses the same own-network agent test as the overall figures, applied to
            ' new-production receipts plus all agricultural policies.
            resultado.RedPropiaNuevaProduccion = Math.Round(lrNP.Where(Function(x) x.idAgente = idAgSevilla OrElse x.idAgente = idAgAntequera).Sum(Function(x) x.PrimaNeta.Value) + lp.Where(Function(x) x.idAgente = idAgSevilla OrElse x.idAgente = idAgAntequera).Sum(Function(x) x.primaComercialNeta.Value), 2, MidpointRounding.AwayFromZero)
            resultado.RedPropiaNuevaProduccionPF = Math.Round(lrpfNP.Where(Function(x) x.idAgente = idAgSevilla OrElse x.idAgente = idAgAntequera).Sum(Function(x) x.PrimaNeta.Value) + lppf.Where(Function(x) x.idAgente = idAgSevilla OrElse x.idAgente = idAgAntequera).Sum(Function(x) x.primaComercialNeta.Value), 2, MidpointRounding.AwayFromZero)
            resultado.RedPropiaNuevaProduccionPJ = Math.Round(lrpjNP.Where(Function(x) x.idAgente = idAgSevilla OrElse x.idAgente = idAgAntequera).Sum(Function(x) x.PrimaNeta.Value) + lppj.Where(Function(x) x.idAgente = idAgSevilla OrElse x.idAgente = idAgAntequera).Sum(Function(x) x.primaComercialNeta.Value), 2, MidpointRounding.AwayFromZero)

            ' As with the overall figures, the external and uncovered new-production amounts are
            ' derived by subtracting from the already-rounded new-production premiums.
            resultado.ColaboradoresExternosNuevaProduccion = Math.Round(resultado.PrimasDevengadasNuevaProduccion - resultado.RedPropiaNuevaProduccion, 2, MidpointRounding.AwayFromZero)
            resultado.ColaboradoresExternosNuevaProduccionPF = Math.Round(resultado.PrimasDevengadasNuevaProduccionPF - resultado.RedPropiaNuevaProduccionPF, 2, MidpointRounding.AwayFromZero)
            resultado.ColaboradoresExternosNuevaProduccionPJ = Math.Round(resultado.PrimasDevengadasNuevaProduccionPJ - resultado.RedPropiaNuevaProduccionPJ, 2, MidpointRounding.AwayFromZero)

            resultado.OtrosCorredoresNuevaProduccion = 0
            resultado.OtrosCorredoresNuevaProduccionPF = 0
            resultado.OtrosCorredoresNuevaProduccionPJ = 0

            ' Only new-production receipts can count as immediately covered. Agricultural premiums
            ' therefore end up in the uncovered amount below.
            resultado.CoberturaInmediataNuevaProduccion = Math.Round(lrNP.Where(Function(x) Not (x.idTipoPago.HasValue AndAlso x.idTipoPago = idCobroCia)).Sum(Function(x) x.PrimaNeta.Value), 2, MidpointRounding.AwayFromZero)
            resultado.CoberturaInmediataNuevaProduccionPF = Math.Round(lrpfNP.Where(Function(x) Not (x.idTipoPago.HasValue AndAlso x.idTipoPago = idCobroCia)).Sum(Function(x) x.PrimaNeta.Value), 2, MidpointRounding.AwayFromZero)
            resultado.CoberturaInmediataNuevaProduccionPJ = Math.Round(lrpjNP.Where(Function(x) Not (x.idTipoPago.HasValue AndAlso x.idTipoPago = idCobroCia)).Sum(Function(x) x.PrimaNeta.Value), 2, MidpointRounding.AwayFromZero)

            ' The uncovered amount is the new-production premiums minus the immediately covered
            ' amount. For example, 500.00 - 320.00 gives 180.00.
            resultado.SinCoberturaInmediataNuevaProduccion = Math.Round(resultado.PrimasDevengadasNuevaProduccion - resultado.CoberturaInmediataNuevaProduccion, 2, MidpointRounding.AwayFromZero)
            resultado.SinCoberturaInmediataNuevaProduccionPF = Math.Round(resultado.PrimasDevengadasNuevaProduccionPF - resultado.CoberturaInmediataNuevaProduccionPF, 2, MidpointRounding.AwayFromZero)
            resultado.SinCoberturaInmediataNuevaProduccionPJ = Math.Round(resultado.PrimasDevengadasNuevaProduccionPJ - resultado.CoberturaInmediataNuevaProduccionPJ, 2, MidpointRounding.AwayFromZero)

            ' Receipt commissions are read with Value and must not be null. Agricultural
            ' commissions with no value are skipped rather than read.
            resultado.ComisionesCompañiaTotal = Math.Round(lrt.Sum(Function(x) x.TotalComision.Value) + lp.Where(Function(x) x.totalComisiones.HasValue).Sum(Function(x) x.totalComisiones.Value), 2, MidpointRounding.AwayFromZero)
            ' lrpf already holds only receipts failing EsCIFValido, so this extra CIF test keeps
            ' the same records. The PJ line works the same way with lrpj.
            resultado.ComisionesCompañiaPF = Math.Round(lrpf.Where(Function(x) Not x.CIFTomador.EsCIFValido).Sum(Function(x) x.TotalComision.Value) + lppf.Where(Function(x) x.totalComisiones.HasValue).Sum(Function(x) x.totalComisiones.Value), 2, MidpointRounding.AwayFromZero)
            resultado.ComisionesCompañiaPJ = Math.Round(lrpj.Where(Function(x) x.CIFTomador.EsCIFValido).Sum(Function(x) x.TotalComision.Value) + lppj.Where(Function(x) x.totalComisiones.HasValue).Sum(Function(x) x.totalComisiones.Value), 2, MidpointRounding.AwayFromZero)
            ' Agent commissions follow the same pattern as the company commissions, with null
            ' agricultural values skipped by the HasValue filter.
            resultado.ComisionesAgenteTotal = Math.Round(lrt.Sum(Function(x) x.ComisionAgente.Value) + lp.Where(Function(x) x.comisionesComisionAgente.HasValue).Sum(Function(x) x.comisionesComisionAgente.Value), 2, MidpointRounding.AwayFromZero)
            resultado.ComisionesAgentePF = Math.Round(lrpf.Where(Function(x) Not x.CIFTomador.EsCIFValido).Sum(Function(x) x.ComisionAgente.Value) + lppf.Where(Function(x) x.comisionesComisionAgente.HasValue).Sum(Function(x) x.comisionesComisionAgente.Value), 2, MidpointRounding.AwayFromZero)
            resultado.ComisionesAgentePJ = Math.Round(lrpj.Where(Function(x) x.CIFTomador.EsCIFValido).Sum(Function(x) x.ComisionAgente.Value) + lppj.Where(Function(x) x.comisionesComisionAgente.HasValue).Sum(Function(x) x.comisionesComisionAgente.Value), 2, MidpointRounding.AwayFromZero)

            ' New-production commissions use the new-production receipts, but still add every
            ' agricultural policy's commission.
            resultado.ComisionesCompañiaNPTotal = Math.Round(lrNP.Sum(Function(x) x.TotalComision.Value) + lp.Where(Function(x) x.totalComisiones.HasValue).Sum(Function(x) x.totalComisiones.Value), 2, MidpointRounding.AwayFromZero)
            resultado.ComisionesCompañiaNPPF = Math.Round(lrpfNP.Where(Function(x) Not x.CIFTomador.EsCIFValido).Sum(Function(x) x.TotalComision.Value) + lppf.Where(Function(x) x.totalComisiones.HasValue).Sum(Function(x) x.totalComisiones.Value), 2, MidpointRounding.AwayFromZero)
            resultado.ComisionesCompañiaNPPJ = Math.Round(lrpjNP.Where(Function(x) x.CIFTomador.EsCIFValido).Sum(Function(x) x.TotalComision.Value) + lppj.Where(Function(x) x.totalComisiones.HasValue).Sum(Function(x) x.totalComisiones.Value), 2, MidpointRounding.AwayFromZero)

            ' As with the company commissions above, the agent commissions for new production add
            ' every agricultural policy's agent commission.
            resultado.ComisionesAgenteNPTotal = Math.Round(lrNP.Sum(Function(x) x.ComisionAgente.Value) + lp.Where(Function(x) x.comisionesComisionAgente.HasValue).Sum(Function(x) x.comisionesComisionAgente.Value), 2, MidpointRounding.AwayFromZero)
            resultado.ComisionesAgenteNPPF = Math.Round(lrpfNP.Where(Function(x) Not x.CIFTomador.EsCIFValido).Sum(Function(x) x.ComisionAgente.Value) + lppf.Where(Function(x) x.comisionesComisionAgente.HasValue).Sum(Function(x) x.comisionesComisionAgente.Value), 2, MidpointRounding.AwayFromZero)
            resultado.ComisionesAgenteNPPJ = Math.Round(lrpjNP.Where(Function(x) x.CIFTomador.EsCIFValido).Sum(Function(x) x.ComisionAgente.Value) + lppj.Where(Function(x) x.comisionesComisionAgente.HasValue).Sum(Function(x) x.comisionesComisionAgente.Value), 2, MidpointRounding.AwayFromZero)

            Return resultado
        Catch ex As Exception
            ' Any failure, such as a missing company, a null Value or a missing province, is
            ' rethrown as a plain Exception with the same message. The original exception is kept
            ' as InnerException.
            Throw New Exception(ex.Message, ex)
        End Try
    End Function
#End Region

End Class
