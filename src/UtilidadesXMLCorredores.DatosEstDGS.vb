' Computes the figures for a DGS statistics report from the receipts in lrs and the agrarian
' policies in lpas. Both lists live in the partial class UtilidadesXMLCorredores, which also
' supplies lCias, bd, RamosVida and the agent, payment and type ids used below. ObtieneDatosEstDGS
' splits each source into natural persons (holder CIF failing EsCIFValido) and legal persons, then
' narrows all four lists by office, company and province, in that order. From those lists it fills
' one DatosEstDGS with counts, premiums, shares, network and coverage splits and commissions, each
' as a total plus a PF and a PJ part. A second block repeats most figures for new production,
' which keeps only receipts of type idTRE, idTRES or idTREX but every agrarian policy.
Imports tsl5.Extensiones

Partial Public Class UtilidadesXMLCorredores

#Region "XML Informe DGS"
    ''' <summary>
    ''' Oficina picks the office filter, matched exactly and case-sensitively, so the default "" and
    ''' any unknown value apply no office filter. An idCia of 0 or less means every company.
    ''' Provincias Nothing means every province, while an empty list lets no record pass. Any
    ''' failure is rethrown from the Catch block at the end.
    ''' </summary>
    Public Function ObtieneDatosEstDGS(Optional Oficina As String = "", Optional idCia As Integer = 0, Optional Provincias As List(Of String) = Nothing) As DatosEstDGS
        Try
            Dim d As New DatosEstDGS
            'Dividimos los recibos de nueva producción en dos partes, personas físicas y jurídicas.
            'Sacamos las polizas de vida y no vida
            Dim lrs_Naturales As List(Of bdGestionSeltefen.vf_recibosextendidos)
            Dim lrs_Juridicas As List(Of bdGestionSeltefen.vf_recibosextendidos)
            ' The RC variables receive deferred Where queries further down, so every later Sum or
            ' GroupBy over them runs the type filter again.
            Dim lrs_NaturalesRC As IEnumerable(Of bdGestionSeltefen.vf_recibosextendidos)
            Dim lrs_JuridicasRC As IEnumerable(Of bdGestionSeltefen.vf_recibosextendidos)

            Dim lps_Naturales As List(Of bdGestionSeltefen.polizasagrario)
            Dim lps_Juridicas As List(Of bdGestionSeltefen.polizasagrario)

            Select Case Oficina
                Case "SEVILLA"

                    ' SEVILLA keeps every receipt whose Oficina is anything other than ANTEQUERA,
                    ' including empty or unknown offices.
                    lrs_Naturales = lrs.Where(Function(X) Not (X.CIFTomador.EsCIFValido) AndAlso X.Oficina <> "ANTEQUERA").ToList
                    lrs_Juridicas = lrs.Where(Function(X) X.CIFTomador.EsCIFValido AndAlso X.Oficina <> "ANTEQUERA").ToList

                    ' SEVILLA drops only policies whose agent has an address with a postal code
                    ' starting "29". An agent with no address, or with an address but no postal
                    ' code, keeps the policy.
                    lps_Naturales = lpas.Where(Function(X) Not X.entidades1.CIF.EsCIFValido AndAlso Not (X.agentes.idDireccion.HasValue AndAlso X.agentes.direcciones.CodigoPostal IsNot Nothing AndAlso X.agentes.direcciones.CodigoPostal.StartsWith("29"))).ToList
                    lps_Juridicas = lpas.Where(Function(X) X.entidades1.CIF.EsCIFValido AndAlso Not (X.agentes.idDireccion.HasValue AndAlso X.agentes.direcciones.CodigoPostal IsNot Nothing AndAlso X.agentes.direcciones.CodigoPostal.StartsWith("29"))).ToList


                Case "ANTEQUERA"

                    lrs_Naturales = lrs.Where(Function(X) Not X.CIFTomador.EsCIFValido AndAlso X.Oficina = "ANTEQUERA").ToList
                    lrs_Juridicas = lrs.Where(Function(X) X.CIFTomador.EsCIFValido AndAlso X.Oficina = "ANTEQUERA").ToList

                    ' AndAlso binds tighter than OrElse, so this reads: no agent address, OrElse
                    ' (postal code present AndAlso starting "29"). A policy whose agent has no
                    ' address therefore passes both this filter and the SEVILLA one, while an
                    ' address without a postal code passes only SEVILLA.
                    lps_Naturales = lpas.Where(Function(X) Not X.entidades1.CIF.EsCIFValido AndAlso (Not X.agentes.idDireccion.HasValue OrElse X.agentes.direcciones.CodigoPostal IsNot Nothing AndAlso X.agentes.direcciones.CodigoPostal.StartsWith("29"))).ToList
                    lps_Juridicas = lpas.Where(Function(X) X.entidades1.CIF.EsCIFValido AndAlso (Not X.agentes.idDireccion.HasValue OrElse X.agentes.direcciones.CodigoPostal IsNot Nothing AndAlso X.agentes.direcciones.CodigoPostal.StartsWith("29"))).ToList

                Case Else

                    ' Any other office value only splits by CIF, keeping every record.
                    lrs_Naturales = lrs.Where(Function(X) Not X.CIFTomador.EsCIFValido).ToList
                    lrs_Juridicas = lrs.Where(Function(X) X.CIFTomador.EsCIFValido).ToList
                    lps_Naturales = lpas.Where(Function(x) Not x.entidades1.CIF.EsCIFValido).ToList
                    lps_Juridicas = lpas.Where(Function(x) x.entidades1.CIF.EsCIFValido).ToList

            End Select

            ' Receipts are matched on idCompania and policies on idCia. lCias.First throws when no
            ' company carries idCia, and that exception reaches the Catch block.
            If idCia > 0 Then
                lrs_Naturales = lrs_Naturales.Where(Function(X) X.idCompania = idCia).ToList
                lrs_Juridicas = lrs_Juridicas.Where(Function(X) X.idCompania = idCia).ToList
                lps_Naturales = lps_Naturales.Where(Function(X) X.idCia = idCia).ToList
                lps_Juridicas = lps_Juridicas.Where(Function(X) X.idCia = idCia).ToList
                d.Compañia = lCias.First(Function(X) X.idCompañia = idCia).Nombre
                ' This CodigoDGS is replaced by the province-based code below when at least one
                ' province is given.
                d.CodigoDGS = lCias.First(Function(X) X.idCompañia = idCia).CodigoDGS.NothingAVacio
            Else
                ' Negative ids also take this branch. CodigoDGS then stays unset unless a province
                ' sets it.
                d.Compañia = "TODAS"
            End If

            ' Receipts are matched on the agent's province name field, and policies on the
            ' province code of the agent's address.
            If Provincias IsNot Nothing Then

                lrs_Naturales = lrs_Naturales.Where(Function(X) Provincias.Contains(X.ProvinciaAgente)).ToList
                lrs_Juridicas = lrs_Juridicas.Where(Function(X) Provincias.Contains(X.ProvinciaAgente)).ToList

                ' A policy whose agent has no address matches no province.
                lps_Naturales = lps_Naturales.Where(Function(X) Not X.entidades1.CIF.EsCIFValido AndAlso X.agentes.idDireccion.HasValue AndAlso Provincias.Contains(X.agentes.direcciones.CodigoProvincia)).ToList
                lps_Juridicas = lps_Juridicas.Where(Function(X) X.entidades1.CIF.EsCIFValido AndAlso X.agentes.idDireccion.HasValue AndAlso Provincias.Contains(X.agentes.direcciones.CodigoProvincia)).ToList

                ' Only the first province decides ComunidadAutonoma and CodigoDGS. An empty list
                ' sets neither.
                Dim sCodigoProvincia = Provincias.FirstOrDefault
                If Provincias.Count > 0 Then
                Dim oProvincia = bd.provincias.First(Function(x) x.CodigoProvincia = sCodigoProvincia)
                d.ComunidadAutonoma = oProvincia.ComunidadAutonoma
                ' The autonomous community's ValorNumerico1 is padded on the left to two
                ' characters, so 7 becomes "07" and a value of two or more digits is kept as is.
                d.CodigoDGS = bd.enumeraciones.FirstOrDefault(Function(x) x.idEnumeracion = oProvincia.idCCAA).ValorNumerico1.ToString.PadLeft(2, "0"c)
                End If
            Else
                d.ComunidadAutonoma = "TODAS"

            End If


            ' Union drops duplicates by default equality. Because the two halves are disjoint, the
            ' result holds every record of both.
            Dim lrs_Union = lrs_Naturales.Union(lrs_Juridicas).ToList
            'Sacamos el número de polizas totales
            Dim lps_Union = lps_Naturales.Union(lps_Juridicas).ToList

            ' Receipts are counted once per distinct CiaNumeroPoliza, and each agrarian policy
            ' counts once. For example, receipt keys A, A, B plus 2 policies give 2 + 2 = 4.
            d.NumeroPolizas = lrs_Union.GroupBy(Function(x) x.CiaNumeroPoliza).Count + lps_Union.Count
            d.NumeroPolizasPF = lrs_Naturales.GroupBy(Function(x) x.CiaNumeroPoliza).Count + lps_Naturales.Count
            d.NumeroPolizasPJ = lrs_Juridicas.GroupBy(Function(x) x.CiaNumeroPoliza).Count + lps_Juridicas.Count

            'Sacamos el número de entidades
            Dim idsCiasRecsNP = lrs_Union.GroupBy(Function(x) x.idCompania).Select(Function(x) x.First.idCompania.Value).ToArray
            Dim idsCiasRecsP = lps_Union.GroupBy(Function(x) x.idCia).Select(Function(x) x.First.idCia.Value).ToArray
            ' Companies from policies are added only when no receipt already names them. Receipt
            ' ids {1, 2} and policy ids {2, 3} give {1, 2, 3}.
            d.idsCias = idsCiasRecsNP.Union(idsCiasRecsP.Except(idsCiasRecsNP).ToArray).ToArray

            ' This equals the length of idsCias, because the Except removes the overlap before
            ' counting.
            d.NumeroEntidadesTotal = idsCiasRecsNP.Count + idsCiasRecsP.Except(idsCiasRecsNP).Count

            ' Each figure is rounded to two decimals with halves away from zero, so 10.125 becomes
            ' 10.13.
            d.PrimasDevengadasTotal = Math.Round(lrs_Union.Sum(Function(x) x.PrimaNeta.Value) + lps_Union.Sum(Function(x) x.primaComercialNeta.Value), 2, MidpointRounding.AwayFromZero)
            d.PrimasDevengadasPF = Math.Round(lrs_Naturales.Sum(Function(x) x.PrimaNeta.Value) + lps_Naturales.Sum(Function(x) x.primaComercialNeta.Value), 2, MidpointRounding.AwayFromZero)
            d.PrimasDevengadasPJ = Math.Round(lrs_Juridicas.Sum(Function(x) x.PrimaNeta.Value) + lps_Juridicas.Sum(Function(x) x.primaComercialNeta.Value), 2, MidpointRounding.AwayFromZero)

            ' Only receipts are split by RamosVida. Agrarian policy premiums always count as
            ' non-life, so Vida plus NoVida equals the devengadas total before rounding.
            d.PrimasVida = Math.Round(lrs_Union.Where(Function(x) RamosVida.Contains(x.idRamo.Value)).Sum(Function(x) x.PrimaNeta.Value), 2, MidpointRounding.AwayFromZero)
            d.PrimasVidaPF = Math.Round(lrs_Naturales.Where(Function(x) RamosVida.Contains(x.idRamo.Value)).Sum(Function(x) x.PrimaNeta.Value), 2, MidpointRounding.AwayFromZero)
            d.PrimasVidaPJ = Math.Round(lrs_Juridicas.Where(Function(x) RamosVida.Contains(x.idRamo.Value)).Sum(Function(x) x.PrimaNeta.Value), 2, MidpointRounding.AwayFromZero)
            d.PrimasNoVida = Math.Round(lrs_Union.Where(Function(x) Not RamosVida.Contains(x.idRamo.Value)).Sum(Function(x) x.PrimaNeta.Value) + lps_Union.Sum(Function(x) x.primaComercialNeta.Value), 2, MidpointRounding.AwayFromZero)
            d.PrimasNoVidaPF = Math.Round(lrs_Naturales.Where(Function(x) Not RamosVida.Contains(x.idRamo.Value)).Sum(Function(x) x.PrimaNeta.Value) + lps_Naturales.Sum(Function(x) x.primaComercialNeta.Value), 2, MidpointRounding.AwayFromZero)
            d.PrimasNoVidaPJ = Math.Round(lrs_Juridicas.Where(Function(x) Not RamosVida.Contains(x.idRamo.Value)).Sum(Function(x) x.PrimaNeta.Value) + lps_Juridicas.Sum(Function(x) x.primaComercialNeta.Value), 2, MidpointRounding.AwayFromZero)

            ' All six shares divide by the overall PrimasDevengadasTotal, not by the PF or PJ
            ' subtotal. With a total of 200 and PF life premiums of 50, PorcentajeVidaPF is 25,
            ' and the PF and PJ shares add up to the total share.
            d.PorcentajeVidaTotal = Math.Round((d.PrimasVida * 100) / d.PrimasDevengadasTotal, 2, MidpointRounding.AwayFromZero)
            d.PorcentajeVidaPF = Math.Round((d.PrimasVidaPF * 100) / d.PrimasDevengadasTotal, 2, MidpointRounding.AwayFromZero)
            d.PorcentajeVidaPJ = Math.Round((d.PrimasVidaPJ * 100) / d.PrimasDevengadasTotal, 2, MidpointRounding.AwayFromZero)
            d.PorcentajeNoVidaTotal = Math.Round((d.PrimasNoVida * 100) / d.PrimasDevengadasTotal, 2, MidpointRounding.AwayFromZero)
            d.PorcentajeNoVidaPF = Math.Round((d.PrimasNoVidaPF * 100) / d.PrimasDevengadasTotal, 2, MidpointRounding.AwayFromZero)
            d.PorcentajeNoVidaPJ = Math.Round((d.PrimasNoVidaPJ * 100) / d.PrimasDevengadasTotal, 2, MidpointRounding.AwayFromZero)


            ' Own network covers receipts and policies whose idAgente is idAgSevilla or
            ' idAgAntequera.
            d.RedPropiaTotal = Math.Round(lrs_Union.Where(Function(x) x.idAgente = idAgSevilla OrElse x.idAgente = idAgAntequera).Sum(Function(x) x.PrimaNeta.Value) + lps_Union.Where(Function(x) x.idAgente = idAgSevilla OrElse x.idAgente = idAgAntequera).Sum(Function(x) x.primaComercialNeta.Value), 2, MidpointRounding.AwayFromZero)
            d.RedPropiaPF = Math.Round(lrs_Naturales.Where(Function(x) x.idAgente = idAgSevilla OrElse x.idAgente = idAgAntequera).Sum(Function(x) x.PrimaNeta.Value) + lps_Naturales.Where(Function(x) x.idAgente = idAgSevilla OrElse x.idAgente = idAgAntequera).Sum(Function(x) x.primaComercialNeta.Value), 2, MidpointRounding.AwayFromZero)
            d.RedPropiaPJ = Math.Round(lrs_Juridicas.Where(Function(x) x.idAgente = idAgSevilla OrElse x.idAgente = idAgAntequera).Sum(Function(x) x.PrimaNeta.Value) + lps_Juridicas.Where(Function(x) x.idAgente = idAgSevilla OrElse x.idAgente = idAgAntequera).Sum(Function(x) x.primaComercialNeta.Value), 2, MidpointRounding.AwayFromZero)

            ' External collaborators get the remainder, so they include any record with an unset
            ' or other agent.
            d.ColaboradoresExternosTotal = Math.Round(d.PrimasDevengadasTotal - d.RedPropiaTotal, 2, MidpointRounding.AwayFromZero)
            d.ColaboradoresExternosPF = Math.Round(d.PrimasDevengadasPF - d.RedPropiaPF, 2, MidpointRounding.AwayFromZero)
            d.ColaboradoresExternosPJ = Math.Round(d.PrimasDevengadasPJ - d.RedPropiaPJ, 2, MidpointRounding.AwayFromZero)

            ' No figure is derived for other brokers; these are always 0.
            d.OtrosCorredoresTotal = 0
            d.OtrosCorredoresPF = 0
            d.OtrosCorredoresPJ = 0


            ' Only receipts can have immediate coverage: those with no idTipoPago or one other
            ' than idCobroCia. Policies fall into the remainder. With receipts worth 100 (40 of
            ' them idCobroCia) and policies worth 50, coverage is 60 and SinCobertura is 150 - 60
            ' = 90.
            d.CoberturaInmediataTotal = Math.Round(lrs_Union.Where(Function(x) Not (x.idTipoPago.HasValue AndAlso x.idTipoPago = idCobroCia)).Sum(Function(x) x.PrimaNeta.Value), 2, MidpointRounding.AwayFromZero)
            d.CoberturaInmediataPF = Math.Round(lrs_Naturales.Where(Function(x) Not (x.idTipoPago.HasValue AndAlso x.idTipoPago = idCobroCia)).Sum(Function(x) x.PrimaNeta.Value), 2, MidpointRounding.AwayFromZero)
            d.CoberturaInmediataPJ = Math.Round(lrs_Juridicas.Where(Function(x) Not (x.idTipoPago.HasValue AndAlso x.idTipoPago = idCobroCia)).Sum(Function(x) x.PrimaNeta.Value), 2, MidpointRounding.AwayFromZero)
            d.SinCoberturaInmediataTotal = Math.Round(d.PrimasDevengadasTotal - d.CoberturaInmediataTotal, 2, MidpointRounding.AwayFromZero)
            d.SinCoberturaInmediataPF = Math.Round(d.PrimasDevengadasPF - d.CoberturaInmediataPF, 2, MidpointRounding.AwayFromZero)
            d.SinCoberturaInmediataPJ = Math.Round(d.PrimasDevengadasPJ - d.CoberturaInmediataPJ, 2, MidpointRounding.AwayFromZero)

            'SINIESTROS
            Dim lrs_UnionRC = lrs_Union.Where(Function(x) x.idTipo = idTRE OrElse x.idTipo = idTRES OrElse x.idTipo = idTREX)
            ' New production keeps receipts whose idTipo is idTRE, idTRES or idTREX. The agrarian
            ' policy lists are not filtered by type and enter each new-production figure in full.
            lrs_NaturalesRC = lrs_Naturales.Where(Function(x) x.idTipo = idTRE OrElse x.idTipo = idTRES OrElse x.idTipo = idTREX)
            lrs_JuridicasRC = lrs_Juridicas.Where(Function(x) x.idTipo = idTRE OrElse x.idTipo = idTRES OrElse x.idTipo = idTREX)

            'Sacamos el número de póizas, de nueva producción

            Dim idsCiasNuevaProduccion = lrs_UnionRC.GroupBy(Function(x) x.idCompania).Select(Function(x) x.First.idCompania.Value).ToArray
            ' idsCiasRecsP comes from all agrarian policies, so every policy company counts toward
            ' new production, plus each company with a new-production receipt.
            d.NumeroEntidadesNuevaProduccion = idsCiasNuevaProduccion.Count + idsCiasRecsP.Except(idsCiasNuevaProduccion).Count

            ' Distinct new-production receipt policies plus every agrarian policy of the same
            ' person type.
            d.NumeroPolizasNPPF = lrs_NaturalesRC.GroupBy(Function(x) x.CiaNumeroPoliza).Count + lps_Naturales.Count
            d.NumeroPolizasNPPJ = lrs_JuridicasRC.GroupBy(Function(x) x.CiaNumeroPoliza).Count + lps_Juridicas.Count


            ' New-production premiums are new-production receipts plus all agrarian policy
            ' premiums, rounded as above.
            d.PrimasDevengadasNuevaProduccion = Math.Round(lrs_UnionRC.Sum(Function(x) x.PrimaNeta.Value) + lps_Union.Sum(Function(x) x.primaComercialNeta.Value), 2, MidpointRounding.AwayFromZero)
            d.PrimasDevengadasNuevaProduccionPF = Math.Round(lrs_NaturalesRC.Sum(Function(x) x.PrimaNeta.Value) + lps_Naturales.Sum(Function(x) x.primaComercialNeta.Value), 2, MidpointRounding.AwayFromZero)
            d.PrimasDevengadasNuevaProduccionPJ = Math.Round(lrs_JuridicasRC.Sum(Function(x) x.PrimaNeta.Value) + lps_Juridicas.Sum(Function(x) x.primaComercialNeta.Value), 2, MidpointRounding.AwayFromZero)


            ' Life new-production premiums come from receipts only and are rounded here, before
            ' the division below uses them.
            Dim dPrimaNuevaProduccionVida = Math.Round(lrs_UnionRC.Where(Function(x) RamosVida.Contains(x.idRamo.Value)).Sum(Function(x) x.PrimaNeta.Value), 2, MidpointRounding.AwayFromZero)
            Dim dPrimaNuevaProduccionVidaPF = Math.Round(lrs_NaturalesRC.Where(Function(x) RamosVida.Contains(x.idRamo.Value)).Sum(Function(x) x.PrimaNeta.Value), 2, MidpointRounding.AwayFromZero)
            Dim dPrimaNuevaProduccionVidaPJ = Math.Round(lrs_JuridicasRC.Where(Function(x) RamosVida.Contains(x.idRamo.Value)).Sum(Function(x) x.PrimaNeta.Value), 2, MidpointRounding.AwayFromZero)
            ' Each share divides by the overall new-production total. A total of 80 with PF life
            ' premiums of 20 gives 25.
            d.PorcentajeVidaNuevaProduccion = Math.Round((dPrimaNuevaProduccionVida * 100) / d.PrimasDevengadasNuevaProduccion, 2, MidpointRounding.AwayFromZero)
            d.PorcentajeVidaNuevaProduccionPF = Math.Round((dPrimaNuevaProduccionVidaPF * 100) / d.PrimasDevengadasNuevaProduccion, 2, MidpointRounding.AwayFromZero)
            d.PorcentajeVidaNuevaProduccionPJ = Math.Round((dPrimaNuevaProduccionVidaPJ * 100) / d.PrimasDevengadasNuevaProduccion, 2, MidpointRounding.AwayFromZero)

            ' The non-life amounts add every agrarian policy premium to the non-life
            ' new-production receipts.
            Dim dNPNVida = Math.Round(lrs_UnionRC.Where(Function(x) Not RamosVida.Contains(x.idRamo.Value)).Sum(Function(x) x.PrimaNeta.Value) + lps_Union.Sum(Function(x) x.primaComercialNeta.Value), 2, MidpointRounding.AwayFromZero)
            Dim dNPNVidaPF = Math.Round(lrs_NaturalesRC.Where(Function(x) Not RamosVida.Contains(x.idRamo.Value)).Sum(Function(x) x.PrimaNeta.Value) + lps_Naturales.Sum(Function(x) x.primaComercialNeta.Value), 2, MidpointRounding.AwayFromZero)
            Dim dNPNVidaPJ = Math.Round(lrs_JuridicasRC.Where(Function(x) Not RamosVida.Contains(x.idRamo.Value)).Sum(Function(x) x.PrimaNeta.Value) + lps_Juridicas.Sum(Function(x) x.primaComercialNeta.Value), 2, MidpointRounding.AwayFromZero)

            d.PorcentajeNoVidaNuevaProduccion = Math.Round((dNPNVida * 100) / d.PrimasDevengadasNuevaProduccion, 2, MidpointRounding.AwayFromZero)
            ' As the life shares above, the PF and PJ non-life shares are divided by the overall
            ' new-production total.
            d.PorcentajeNoVidaNuevaProduccionPF = Math.Round((dNPNVidaPF * 100) / d.PrimasDevengadasNuevaProduccion, 2, MidpointRounding.AwayFromZero)
            d.PorcentajeNoVidaNuevaProduccionPJ = Math.Round((dNPNVidaPJ * 100) / d.PrimasDevengadasNuevaProduccion, 2, MidpointRounding.AwayFromZero)

            ' Or evaluates both comparisons, which gives the same result as OrElse because neither
            ' comparison has side effects.
            d.RedPropiaNuevaProduccion = Math.Round(lrs_UnionRC.Where(Function(x) x.idAgente = idAgSevilla Or x.idAgente = idAgAntequera).Sum(Function(x) x.PrimaNeta.Value) + lps_Union.Where(Function(x) x.idAgente = idAgSevilla Or x.idAgente = idAgAntequera).Sum(Function(x) x.primaComercialNeta.Value), 2, MidpointRounding.AwayFromZero)
            d.RedPropiaNuevaProduccionPF = Math.Round(lrs_NaturalesRC.Where(Function(x) x.idAgente = idAgSevilla Or x.idAgente = idAgAntequera).Sum(Function(x) x.PrimaNeta.Value) + lps_Naturales.Where(Function(x) x.idAgente = idAgSevilla Or x.idAgente = idAgAntequera).Sum(Function(x) x.primaComercialNeta.Value), 2, MidpointRounding.AwayFromZero)
            d.RedPropiaNuevaProduccionPJ = Math.Round(lrs_JuridicasRC.Where(Function(x) x.idAgente = idAgSevilla Or x.idAgente = idAgAntequera).Sum(Function(x) x.PrimaNeta.Value) + lps_Juridicas.Where(Function(x) x.idAgente = idAgSevilla Or x.idAgente = idAgAntequera).Sum(Function(x) x.primaComercialNeta.Value), 2, MidpointRounding.AwayFromZero)

            ' As with the full-portfolio split, external collaborators receive whatever own
            ' network does not cover.
            d.ColaboradoresExternosNuevaProduccion = Math.Round(d.PrimasDevengadasNuevaProduccion - d.RedPropiaNuevaProduccion, 2, MidpointRounding.AwayFromZero)
            d.ColaboradoresExternosNuevaProduccionPF = Math.Round(d.PrimasDevengadasNuevaProduccionPF - d.RedPropiaNuevaProduccionPF, 2, MidpointRounding.AwayFromZero)
            d.ColaboradoresExternosNuevaProduccionPJ = Math.Round(d.PrimasDevengadasNuevaProduccionPJ - d.RedPropiaNuevaProduccionPJ, 2, MidpointRounding.AwayFromZero)

            d.OtrosCorredoresNuevaProduccion = 0
            d.OtrosCorredoresNuevaProduccionPF = 0
            d.OtrosCorredoresNuevaProduccionPJ = 0
            ' Coverage again uses only new-production receipts, so policies and receipts with
            ' idCobroCia go to SinCobertura.
            d.CoberturaInmediataNuevaProduccion = Math.Round(lrs_UnionRC.Where(Function(x) Not (x.idTipoPago.HasValue AndAlso x.idTipoPago = idCobroCia)).Sum(Function(x) x.PrimaNeta.Value), 2, MidpointRounding.AwayFromZero)
            d.CoberturaInmediataNuevaProduccionPF = Math.Round(lrs_NaturalesRC.Where(Function(x) Not (x.idTipoPago.HasValue AndAlso x.idTipoPago = idCobroCia)).Sum(Function(x) x.PrimaNeta.Value), 2, MidpointRounding.AwayFromZero)
            d.CoberturaInmediataNuevaProduccionPJ = Math.Round(lrs_JuridicasRC.Where(Function(x) Not (x.idTipoPago.HasValue AndAlso x.idTipoPago = idCobroCia)).Sum(Function(x) x.PrimaNeta.Value), 2, MidpointRounding.AwayFromZero)
            d.SinCoberturaInmediataNuevaProduccion = Math.Round(d.PrimasDevengadasNuevaProduccion - d.CoberturaInmediataNuevaProduccion, 2, MidpointRounding.AwayFromZero)
            d.SinCoberturaInmediataNuevaProduccionPF = Math.Round(d.PrimasDevengadasNuevaProduccionPF - d.CoberturaInmediataNuevaProduccionPF, 2, MidpointRounding.AwayFromZero)
            d.SinCoberturaInmediataNuevaProduccionPJ = Math.Round(d.PrimasDevengadasNuevaProduccionPJ - d.CoberturaInmediataNuevaProduccionPJ, 2, MidpointRounding.AwayFromZero)

            ' Every receipt's TotalComision is summed, while policies whose totalComisiones has no
            ' value are skipped.
            d.ComisionesCompañiaTotal = Math.Round(lrs_Union.Sum(Function(x) x.TotalComision.Value) + lps_Union.Where(Function(x) x.totalComisiones.HasValue).Sum(Function(x) x.totalComisiones.Value), 2, MidpointRounding.AwayFromZero)
            d.ComisionesCompañiaPF = Math.Round(lrs_Naturales.Where(Function(x) Not x.CIFTomador.EsCIFValido).Sum(Function(x) x.TotalComision.Value) + lps_Naturales.Where(Function(x) x.totalComisiones.HasValue).Sum(Function(x) x.totalComisiones.Value), 2, MidpointRounding.AwayFromZero)
            d.ComisionesCompañiaPJ = Math.Round(lrs_Juridicas.Where(Function(x) x.CIFTomador.EsCIFValido).Sum(Function(x) x.TotalComision.Value) + lps_Juridicas.Where(Function(x) x.totalComisiones.HasValue).Sum(Function(x) x.totalComisiones.Value), 2, MidpointRounding.AwayFromZero)

            ' Agent commissions follow the same pattern, with policies lacking
            ' comisionesComisionAgente skipped.
            d.ComisionesAgenteTotal = Math.Round(lrs_Union.Sum(Function(x) x.ComisionAgente.Value) + lps_Union.Where(Function(x) x.comisionesComisionAgente.HasValue).Sum(Function(x) x.comisionesComisionAgente.Value), 2, MidpointRounding.AwayFromZero)
            d.ComisionesAgentePF = Math.Round(lrs_Naturales.Where(Function(x) Not x.CIFTomador.EsCIFValido).Sum(Function(x) x.ComisionAgente.Value) + lps_Naturales.Where(Function(x) x.comisionesComisionAgente.HasValue).Sum(Function(x) x.comisionesComisionAgente.Value), 2, MidpointRounding.AwayFromZero)
            d.ComisionesAgentePJ = Math.Round(lrs_Juridicas.Where(Function(x) x.CIFTomador.EsCIFValido).Sum(Function(x) x.ComisionAgente.Value) + lps_Juridicas.Where(Function(x) x.comisionesComisionAgente.HasValue).Sum(Function(x) x.comisionesComisionAgente.Value), 2, MidpointRounding.AwayFromZero)

            ' New-production commissions take type-filtered receipts and every agrarian policy, as
            ' the premiums do.
            d.ComisionesCompañiaNPTotal = Math.Round(lrs_UnionRC.Sum(Function(x) x.TotalComision.Value) + lps_Union.Where(Function(x) x.totalComisiones.HasValue).Sum(Function(x) x.totalComisiones.Value), 2, MidpointRounding.AwayFromZero)
            d.ComisionesCompañiaNPPF = Math.Round(lrs_NaturalesRC.Where(Function(x) Not x.CIFTomador.EsCIFValido).Sum(Function(x) x.TotalComision.Value) + lps_Naturales.Where(Function(x) x.totalComisiones.HasValue).Sum(Function(x) x.totalComisiones.Value), 2, MidpointRounding.AwayFromZero)
            d.ComisionesCompañiaNPPJ = Math.Round(lrs_JuridicasRC.Where(Function(x) x.CIFTomador.EsCIFValido).Sum(Function(x) x.TotalComision.Value) + lps_Juridicas.Where(Function(x) x.totalComisiones.HasValue).Sum(Function(x) x.totalComisiones.Value), 2, MidpointRounding.AwayFromZero)

            d.ComisionesAgenteNPTotal = Math.Round(lrs_UnionRC.Sum(Function(x) x.ComisionAgente.Value) + lps_Union.Where(Function(x) x.comisionesComisionAgente.HasValue).Sum(Function(x) x.comisionesComisionAgente.Value), 2, MidpointRounding.AwayFromZero)
            d.ComisionesAgenteNPPF = Math.Round(lrs_NaturalesRC.Where(Function(x) Not x.CIFTomador.EsCIFValido).Sum(Function(x) x.ComisionAgente.Value) + lps_Naturales.Where(Function(x) x.comisionesComisionAgente.HasValue).Sum(Function(x) x.comisionesComisionAgente.Value), 2, MidpointRounding.AwayFromZero)
            d.ComisionesAgenteNPPJ = Math.Round(lrs_JuridicasRC.Where(Function(x) x.CIFTomador.EsCIFValido).Sum(Function(x) x.ComisionAgente.Value) + lps_Juridicas.Where(Function(x) x.comisionesComisionAgente.HasValue).Sum(Function(x) x.comisionesComisionAgente.Value), 2, MidpointRounding.AwayFromZero)

            ' Every figure on d has been set by this point except those left unset by the company
            ' and province branches.
            Return d
        Catch ex As Exception
            ' Callers receive a plain Exception carrying the same message. The original exception
            ' and its stack trace are kept as InnerException.
            Throw New Exception(ex.Message, ex)
        End Try

    End Function


#End Region


End Class
