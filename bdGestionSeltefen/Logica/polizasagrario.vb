Partial Public Class polizasagrario
    ' CASER's agrarian policy file (RegistrosFicheros.CamposPolizaCaser). Each record adds the policy or, when its number
    ' (poliza) is already there, updates it; its company, agent, sub-agent and plan line by code, its policyholder by CIF
    ' (added when missing), who is also its insured (entidades1, whose CIF the DGS returns read) while it has none; a new policy
    ' has no collected commissions yet (0). A record left out changes nothing. Saves, and returns the messages of the
    ' records left out.
    Public Shared Function IncorporaPolizasCaser(bd As gestionseltefenEntities, contenido As String) As List(Of String)
        Dim errores As New List(Of String)
        For Each linea In RegistrosFicheros.Lineas(contenido)
            Try
                Dim d = RegistrosFicheros.Campos(linea, RegistrosFicheros.CamposPolizaCaser)
                Dim num = d("poliza"), cia = d("Compania"), ag = d("Agente"), sub_ = d("Subagente"), cif = d("CIFTomador"), plan = d("PlanLinea")
                If num = "" Then Throw New FormatException("falta poliza")
                Dim agente = bd.agentes.FirstOrDefault(Function(x) x.Codigo = ag)
                If agente Is Nothing Then Throw New FormatException("agente no existe: " & ag)
                RegistrosFicheros.Asigna(New polizasagrario, linea, RegistrosFicheros.CamposPolizaCaser) ' checked before it touches the tracked policy
                Dim p = bd.polizasagrario.FirstOrDefault(Function(x) x.poliza = num)
                Dim nueva = p Is Nothing
                If nueva Then p = New polizasagrario With {.comisionesComisionAgente = 0, .totalComisiones = 0}
                RegistrosFicheros.Asigna(p, linea, RegistrosFicheros.CamposPolizaCaser)
                p.idAgente = agente.idAgente
                p.idCia = bd.companias.Where(Function(x) x.Codigo = cia).Select(Function(x) CType(x.idCompania, Integer?)).FirstOrDefault()
                p.idSubagente = bd.subagentes.Where(Function(x) x.Codigo = sub_).Select(Function(x) x.idSubagente).FirstOrDefault()
                p.idPlanLinea = bd.planeslineas.Where(Function(x) x.planLinea = plan).Select(Function(x) CType(x.idPlanLineas, Integer?)).FirstOrDefault()
                If cif <> "" Then
                    p.entidades = bd.entidades.FirstOrDefault(Function(x) x.CIF = cif)
                    If p.entidades Is Nothing Then p.entidades = New entidades With {.CIF = cif, .Nombre = d("NombreTomador"), .RazonSocial = d("NombreTomador"), .direcciones1 = New direcciones}
                    If p.entidades1 Is Nothing Then p.entidades1 = p.entidades
                End If
                If nueva Then bd.polizasagrario.AddObject(p)
                bd.SaveChanges()
            Catch ex As FormatException
                errores.Add($"{linea}: REGISTRO MAL FORMADO: {ex.Message}")
            End Try
        Next
        Return errores
    End Function

    ' CASER's commission file (RegistrosFicheros.CamposComisionCaser). Each record adds a historicocomisiones row to the
    ' policy of its number, for the policy's agent, with the file's name and the incorporation time (as ucPolizaAgrario
    ' writes its rows), and adds its amounts to the policy's collected commissions. A row the file already brought (same
    ' file, policy, date and total) is left out, as is one of an unknown policy. Saves, and returns the messages.
    Public Shared Function IncorporaComisionesCaser(bd As gestionseltefenEntities, nombreFichero As String, contenido As String) As List(Of String)
        Dim errores As New List(Of String)
        For Each linea In RegistrosFicheros.Lineas(contenido)
            Try
                Dim h As New historicocomisiones
                Dim num = RegistrosFicheros.Asigna(h, linea, RegistrosFicheros.CamposComisionCaser)("poliza")
                Dim p = bd.polizasagrario.FirstOrDefault(Function(x) x.poliza = num)
                If p Is Nothing Then Throw New FormatException("póliza no existe: " & num)
                If p.historicocomisiones.Any(Function(x) x.nombreFichero = nombreFichero AndAlso x.Ano = h.Ano AndAlso x.Mes = h.Mes AndAlso x.dia = h.dia AndAlso x.totalComisiones = h.totalComisiones) Then
                    errores.Add($"{linea}: YA INCORPORADA")
                    Continue For
                End If
                h.idCodigoAgente = p.idAgente
                h.nombreFichero = nombreFichero
                h.fechaIncorporacion = Now
                p.historicocomisiones.Add(h)
                p.comisionesComisionAgente = p.comisionesComisionAgente.GetValueOrDefault() + h.comisionAgente
                p.comisionesComisionSeltefen += h.comisionSeltefen
                p.comisionesIncentivoAgente += h.incentivoAgente
                p.comisionesIncentivoSeltefen += h.incentivoSeltefen
                p.comisionesNIFNuevo += CDbl(h.comisionesNIFNuevo.GetValueOrDefault())
                p.comisionesTomadorPropio += CDbl(h.comisionesTomadorPropio.GetValueOrDefault())
                p.totalComisiones = p.totalComisiones.GetValueOrDefault() + CDbl(h.totalComisiones)
                bd.SaveChanges()
            Catch ex As FormatException
                errores.Add($"{linea}: REGISTRO MAL FORMADO: {ex.Message}")
            End Try
        Next
        Return errores
    End Function
End Class
