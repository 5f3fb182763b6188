Imports bdGestionSeltefen

Partial Public Class ucRecibo
    Inherits tsWPF.tsUserControl

    ' Recomputes the receipt's amounts after one of them, its type, its effect date or its agent changes.
    ' With RecalculaComision the insurer's commission is taken from the company rates, as ucRecalculaComisionAgentes
    ' does: the line's rate before the company-wide one, within campaign dates, the emission rate for the emission
    ' types (TRC.E, TRC.ES, TRC.EX) and the portfolio rate otherwise; with no rate the stored commission stays.
    ' Without it (TotalComision typed in) the stored commission is kept. The over-commission and the external
    ' surcharge are the broker's alone: both count in its commission but not in the agent's base.
    Private Sub RecalculaDatosEconomicos(RecalculaComision As Boolean)
        If ra Is Nothing Then Exit Sub
        Dim poliza As polizassg = bd.polizassg.First(Function(x) x.idPoliza = ra.idPoliza)
        Dim prima As Double = If(ra.PrimaNeta, 0)
        Dim sobrecomision As Double = If(ra.Sobrecomision, 0)
        Dim recargo As Double = If(ra.RecargoExterno, 0)
        ra.TotalRecibo = Math.Round(prima + If(ra.BonificacionORecargo, 0) + If(ra.Consorcio, 0) + If(ra.Impuesto, 0) + recargo, 2, MidpointRounding.AwayFromZero)

        If RecalculaComision Then
            Dim comisiones As List(Of comisionescompanias) = bd.comisionescompanias.Where(Function(x) x.idCompania = poliza.idCompania AndAlso (x.FechaInicioCampana Is Nothing OrElse x.FechaInicioCampana <= ra.FechaEfecto) AndAlso (x.FechaFinCampana Is Nothing OrElse x.FechaFinCampana >= ra.FechaEfecto)).ToList
            Dim comcia As comisionescompanias = If(comisiones.FirstOrDefault(Function(x) x.idRamo.HasValue AndAlso x.idRamo = poliza.idRamo), comisiones.FirstOrDefault(Function(x) x.idRamo Is Nothing))
            If comcia IsNot Nothing Then
                Dim emision As List(Of Integer) = bd.enumeraciones.Where(Function(x) x.Codigo = "TRC.E" OrElse x.Codigo = "TRC.ES" OrElse x.Codigo = "TRC.EX").Select(Function(x) x.idEnumeracion).ToList
                Dim porcentaje As Double = If(emision.Contains(ra.idTipo), comcia.PorcentajeComisionEmision, comcia.PorcentajeComisionCartera)
                ra.TotalComision = Math.Round(prima * porcentaje / 100 + sobrecomision + recargo, 2, MidpointRounding.AwayFromZero)
            End If
        End If

        ' The agent's rate, looked up as ucRecalculaComisionAgentes does: agent with company and line, with line only,
        ' with company only, else the agent's general conditions; the limit is compared with the net premium.
        Dim porcentajeAgente As Double = 0
        If ra.idAgente.HasValue Then
            Dim agente As agentes = bd.agentes.First(Function(x) x.idAgente = ra.idAgente.Value)
            Dim ca As List(Of comisionesagentes) = bd.comisionesagentes.Where(Function(x) x.idAgente = agente.idAgente).ToList
            Dim comagente As comisionesagentes = If(ca.FirstOrDefault(Function(x) x.idCompania.HasValue AndAlso x.idCompania = poliza.idCompania AndAlso x.idRamo.HasValue AndAlso x.idRamo = poliza.idRamo),
                If(ca.FirstOrDefault(Function(x) x.idCompania Is Nothing AndAlso x.idRamo.HasValue AndAlso x.idRamo = poliza.idRamo),
                   ca.FirstOrDefault(Function(x) x.idRamo Is Nothing AndAlso x.idCompania.HasValue AndAlso x.idCompania = poliza.idCompania)))
            If comagente IsNot Nothing Then
                porcentajeAgente = If(prima <= If(comagente.Limite, 0), comagente.ComisionMenorIgualLimiteEmision, comagente.ComisionMayorLimiteEmision)
            Else
                porcentajeAgente = If(prima <= If(agente.LimiteCondicionesGenerales, 0), agente.ComisionMenorIgualLimiteEmision, agente.ComisionMayorLimiteEmision)
            End If
        End If

        Dim totalComision As Double = If(ra.TotalComision, 0)
        ra.BaseComisionAgente = Math.Round(totalComision - sobrecomision - recargo, 2, MidpointRounding.AwayFromZero)
        ra.PorcentajeComisionAgente = porcentajeAgente
        ra.ComisionAgente = Math.Round(ra.BaseComisionAgente.Value * porcentajeAgente / 100, 2, MidpointRounding.AwayFromZero)
        ra.SeltefenComisionTotal = Math.Round(totalComision - ra.ComisionAgente.Value, 2, MidpointRounding.AwayFromZero)
        ra.LiquidoCia = Math.Round(ra.TotalRecibo.Value - totalComision, 2, MidpointRounding.AwayFromZero)
    End Sub

End Class
