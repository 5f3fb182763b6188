Partial Public Class agentes
    ' Moves the old agent's portfolio to the new agent: every policy, and every receipt not yet settled to an
    ' agent (no liquidacionesagenterecibos row). Sub-agents of the old agent are taken off the moved policies and
    ' receipts. The old agent gets today's FechaBaja if it had none; the result says whether that happened.
    ' The agents come as their Codigo, the value of dxwCambioAgenteRecPol's combos.
    Public Shared Function CambiaCarteraAgente(CodigoAgenteAnterior As Object, CodigoAgenteNuevo As Object) As Boolean
        Dim codAnt = CStr(CodigoAgenteAnterior), codNue = CStr(CodigoAgenteNuevo)
        If codAnt = codNue Then Throw New ArgumentException("El agente anterior y el nuevo son el mismo.")
        Using bd = gestionseltefenEntities.NuevoContexto()
            Dim anterior = bd.agentes.First(Function(x) x.Codigo = codAnt)
            Dim idAnt = anterior.idAgente, idNue = bd.agentes.First(Function(x) x.Codigo = codNue).idAgente
            Dim subsAnt = bd.subagentes.Where(Function(x) x.idAgente = idAnt).Select(Function(x) x.idSubagente).ToList()
            For Each p In bd.polizassg.Where(Function(x) x.idAgente = idAnt).ToList()
                p.idAgente = idNue
                If p.idSubAgente.HasValue AndAlso subsAnt.Contains(p.idSubAgente.Value) Then p.idSubAgente = Nothing
            Next
            For Each r In bd.recibos.Where(Function(x) x.idAgente = idAnt AndAlso Not x.liquidacionesagenterecibos.Any()).ToList()
                r.idAgente = idNue
                If r.idSubagente.HasValue AndAlso subsAnt.Contains(r.idSubagente.Value) Then r.idSubagente = Nothing
            Next
            Dim baja = Not anterior.FechaBaja.HasValue
            If baja Then anterior.FechaBaja = Utilidades.AhoraMysql(bd).Date
            bd.SaveChanges()
            Return baja
        End Using
    End Function
End Class
