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
        Dim recargo As Double = If(ra.RecargoExterno, 0)
        ra.TotalRecibo = Math.Round(If(ra.PrimaNeta, 0) + If(ra.BonificacionORecargo, 0) + If(ra.Consorcio, 0) + If(ra.Impuesto, 0) + recargo, 2, MidpointRounding.AwayFromZero)

        ' The commissions by the data layer's rule (the insurer's rates only with RecalculaComision), with the receipt's
        ' agent; the agent's rate is looked up as ucRecalculaComisionAgentes does.
        Dim agente As agentes = If(ra.idAgente.HasValue, bd.agentes.First(Function(x) x.idAgente = ra.idAgente.Value), Nothing)
        Dim emision As List(Of Integer) = bd.enumeraciones.Where(Function(x) x.Codigo = "TRC.E" OrElse x.Codigo = "TRC.ES" OrElse x.Codigo = "TRC.EX").Select(Function(x) x.idEnumeracion).ToList
        bdGestionSeltefen.recibos.CalculaComisiones(ra, poliza, agente, If(RecalculaComision, bd.comisionescompanias.Where(Function(x) x.idCompania = poliza.idCompania).ToList, Nothing),
            If(agente Is Nothing, New List(Of comisionesagentes), bd.comisionesagentes.Where(Function(x) x.idAgente = agente.idAgente).ToList), emision)
    End Sub

End Class
