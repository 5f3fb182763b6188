Imports System.Globalization
Imports System.Linq.Dynamic
Imports System.Text

' Entity sets of the views (Sql/vistas.sql) and the context's query methods. Entity-set name = property name = view name.
Partial Public Class gestionseltefenEntities
    ''' <summary>
    ''' The view sets follow the same pattern as the table sets, with each name string kept equal to
    ''' its property.
    ''' </summary>
    Private _vf_documentospolizassgextendidas As ObjectSet(Of vf_documentospolizassgextendidas)
    Public ReadOnly Property vf_documentospolizassgextendidas As ObjectSet(Of vf_documentospolizassgextendidas)
        Get
            Return Conjunto("vf_documentospolizassgextendidas", _vf_documentospolizassgextendidas)
        End Get
    End Property
    Private _vf_liquidacionesagentesverifactu As ObjectSet(Of vf_liquidacionesagentesverifactu)
    Public ReadOnly Property vf_liquidacionesagentesverifactu As ObjectSet(Of vf_liquidacionesagentesverifactu)
        Get
            Return Conjunto("vf_liquidacionesagentesverifactu", _vf_liquidacionesagentesverifactu)
        End Get
    End Property
    Private _vf_liquidacionesciasextendidas As ObjectSet(Of vf_liquidacionesciasextendidas)
    Public ReadOnly Property vf_liquidacionesciasextendidas As ObjectSet(Of vf_liquidacionesciasextendidas)
        Get
            Return Conjunto("vf_liquidacionesciasextendidas", _vf_liquidacionesciasextendidas)
        End Get
    End Property
    Private _vf_liquidacionesrecibosextendidas As ObjectSet(Of vf_liquidacionesrecibosextendidas)
    Public ReadOnly Property vf_liquidacionesrecibosextendidas As ObjectSet(Of vf_liquidacionesrecibosextendidas)
        Get
            Return Conjunto("vf_liquidacionesrecibosextendidas", _vf_liquidacionesrecibosextendidas)
        End Get
    End Property
    Private _vf_polagrextendidas As ObjectSet(Of vf_polagrextendidas)
    Public ReadOnly Property vf_polagrextendidas As ObjectSet(Of vf_polagrextendidas)
        Get
            Return Conjunto("vf_polagrextendidas", _vf_polagrextendidas)
        End Get
    End Property
    Private _vf_polizasextendidas As ObjectSet(Of vf_polizasextendidas)
    Public ReadOnly Property vf_polizasextendidas As ObjectSet(Of vf_polizasextendidas)
        Get
            Return Conjunto("vf_polizasextendidas", _vf_polizasextendidas)
        End Get
    End Property
    Private _vf_recibos_estadisticas As ObjectSet(Of vf_recibos_estadisticas)
    Public ReadOnly Property vf_recibos_estadisticas As ObjectSet(Of vf_recibos_estadisticas)
        Get
            Return Conjunto("vf_recibos_estadisticas", _vf_recibos_estadisticas)
        End Get
    End Property
    ''' <summary>
    ''' This is the view that ObtieneRecibosPendientesLiquidacionAgentes,
    ''' ObtieneRecibosPendientesDescobro, Obtiene_ve_recibos and both amortization queries join or
    ''' read, always matched on idRecibo.
    ''' </summary>
    Private _vf_recibosextendidos As ObjectSet(Of vf_recibosextendidos)
    Public ReadOnly Property vf_recibosextendidos As ObjectSet(Of vf_recibosextendidos)
        Get
            Return Conjunto("vf_recibosextendidos", _vf_recibosextendidos)
        End Get
    End Property
    Private _vf_recibosextendidos_lc As ObjectSet(Of vf_recibosextendidos_lc)
    Public ReadOnly Property vf_recibosextendidos_lc As ObjectSet(Of vf_recibosextendidos_lc)
        Get
            Return Conjunto("vf_recibosextendidos_lc", _vf_recibosextendidos_lc)
        End Get
    End Property
    Private _vf_recibosextendidos_ti As ObjectSet(Of vf_recibosextendidos_ti)
    Public ReadOnly Property vf_recibosextendidos_ti As ObjectSet(Of vf_recibosextendidos_ti)
        Get
            Return Conjunto("vf_recibosextendidos_ti", _vf_recibosextendidos_ti)
        End Get
    End Property
    Private _vf_siniestros_eiac_extendidos As ObjectSet(Of vf_siniestros_eiac_extendidos)
    Public ReadOnly Property vf_siniestros_eiac_extendidos As ObjectSet(Of vf_siniestros_eiac_extendidos)
        Get
            Return Conjunto("vf_siniestros_eiac_extendidos", _vf_siniestros_eiac_extendidos)
        End Get
    End Property
    Private _vf_siniestrosextendidos As ObjectSet(Of vf_siniestrosextendidos)
    Public ReadOnly Property vf_siniestrosextendidos As ObjectSet(Of vf_siniestrosextendidos)
        Get
            Return Conjunto("vf_siniestrosextendidos", _vf_siniestrosextendidos)
        End Get
    End Property

    ''' <summary>
    ''' An unknown code gives 0 (the default Integer from FirstOrDefault) instead of an error, and
    ''' callers compare with that value as it comes.
    ''' </summary>
    Private Function IdEnumeracion(codigo As String) As Integer
        Return enumeraciones.Where(Function(e) e.Codigo = codigo).Select(Function(e) e.idEnumeracion).FirstOrDefault
    End Function

    ' Agent commissions waiting to be settled: receipts with an agent and a commission that are collected (FechaPago),
    ' not cancelled nor returned by the bank and in no agent settlement yet; plus one row per regularisation not yet
    ' settled (idLiquidacionAgente empty), marked EsRetornoComision_TMP, for the regularisation's agent, and its amount given
    ' back: of every type, the commission recalculation's difference (what the agent holds over the recalculated commission) too.
    Public Function ObtieneRecibosPendientesLiquidacionAgentes() As List(Of vf_recibosextendidos)
        ' The view is read untracked, so the rows returned and any values set on them below are
        ' not written back on save.
        Dim vista = QueryableExtensions.AsNoTracking(vf_recibosextendidos)
        ' This filter runs in the database; ToList gives a list that the regularisation rows can
        ' be appended to.
        Dim pendientes = vista.Where(Function(r) r.idAgente.HasValue AndAlso r.ComisionAgente.HasValue AndAlso r.ComisionAgente <> 0 AndAlso r.FechaPago.HasValue AndAlso
                                         Not r.FechaBaja.HasValue AndAlso Not r.FechaDevolucionBanco.HasValue AndAlso Not r.FechaLiquidacionAgente.HasValue).ToList
        Dim regs = regularizacionespagosagentes.Where(Function(g) Not g.idLiquidacionAgente.HasValue).ToList
        If regs.Count > 0 Then
            ' The receipts and agents named by the regularisations are loaded with one query each,
            ' rather than one per regularisation, and are keyed by id in memory; ToDictionary
            ' needs each idRecibo and idAgente to occur only once in what it receives.
            Dim idsRecibos = regs.Select(Function(g) g.idRecibo).Distinct.ToList
            Dim idsAgentes = regs.Select(Function(g) g.idAgente).Distinct.ToList
            Dim recibosReg = vista.Where(Function(r) idsRecibos.Contains(r.idRecibo)).ToList.ToDictionary(Function(r) r.idRecibo)
            Dim ags = agentes.Where(Function(a) idsAgentes.Contains(a.idAgente)).ToList.ToDictionary(Function(a) a.idAgente)
            ' The final sort is stable, so rows that tie on agent, date and receipt keep this
            ' order: the receipt's own row first, then its regularisations by idRegularizacion.
            For Each g In regs.OrderBy(Function(x) x.idRegularizacion)
                Dim r As vf_recibosextendidos = Nothing
                ' A regularisation whose receipt has no row in the view is skipped without notice.
                If Not recibosReg.TryGetValue(g.idRecibo, r) Then Continue For
                Dim c = r.Copia
                c.EsRetornoComision_TMP = True
                c.idRegularizacion_TMP = g.idRegularizacion
                ' The sign is reversed: a regularisation of 30 yields a row with
                ' ImporteALiquidarAgente = -30.
                c.ImporteALiquidarAgente = -g.Importe
                c.TipoLiquidacionAgente = If(String.IsNullOrEmpty(g.Concepto), "REGULARIZACIÓN", g.Concepto)
                Dim a As agentes = Nothing
                ' When the regularisation's agent is not found, the row keeps the receipt's agent
                ' fields.
                If ags.TryGetValue(g.idAgente, a) Then
                    c.idAgente = a.idAgente : c.CodigoAgente = a.Codigo : c.Agente = a.Nombre
                End If
                pendientes.Add(c)
            Next
        End If
        ' The sort key is CodigoAgente, then FechaEfecto, then idRecibo; a Nothing CodigoAgente
        ' sorts before every code.
        Return pendientes.OrderBy(Function(r) r.CodigoAgente).ThenBy(Function(r) r.FechaEfecto).ThenBy(Function(r) r.idRecibo).ToList
    End Function

    ' Receipts to give back to the insurer as uncollected: settled to it (TIPLIQ.LIQUIDACION), then cancelled as
    ' uncollected (CABA.DES), and not yet in an uncollected or returned settlement (TIPLIQ.DESCOBRO / TIPLIQ.DEVUELTO).
    Public Function ObtieneRecibosPendientesDescobro() As List(Of vf_recibosextendidos)
        Dim idDescobro = IdEnumeracion("CABA.DES")
        Dim idLiq = IdEnumeracion("TIPLIQ.LIQUIDACION")
        ' An unknown code resolves to 0 here, as anywhere IdEnumeracion is used.
        Dim idsFin = {IdEnumeracion("TIPLIQ.DESCOBRO"), IdEnumeracion("TIPLIQ.DEVUELTO")}.ToList
        ' This is one database query that fetches only ids. It keeps receipts cancelled with the
        ' CABA.DES cause that appear in at least one LIQUIDACION settlement and in no DESCOBRO or
        ' DEVUELTO one; a receipt settled twice counts once.
        Dim ids = recibos.Where(Function(r) r.FechaBaja.HasValue AndAlso r.idCausaBaja = idDescobro AndAlso
                                    r.liquidacionescompaniasrecibos.Any(Function(l) l.liquidacionescompanias.idTipoLiquidacion = idLiq) AndAlso
                                    Not r.liquidacionescompaniasrecibos.Any(Function(l) idsFin.Contains(l.liquidacionescompanias.idTipoLiquidacion))).Select(Function(r) r.idRecibo).ToList
        ' The id list becomes an IN list in the SQL, so the query grows with the number of pending
        ' receipts.
        Return QueryableExtensions.AsNoTracking(vf_recibosextendidos).Where(Function(v) ids.Contains(v.idRecibo)).OrderBy(Function(v) v.CodigoCia).ThenBy(Function(v) v.FechaEfecto).ToList
    End Function

    ' Agrarian commissions received from the insurers and not yet settled to the agent.
    Public Function ObtieneComisionesPendientesLiquidacionAgentesAgrario() As List(Of historicocomisiones)
        ' A row needs neither fechaLiquidacion nor idLiquidacionAgente and a non-zero
        ' TotalComisionAgente; rows are ordered by idCodigoAgente, then fechaIncorporacion.
        Return historicocomisiones.Where(Function(h) Not h.fechaLiquidacion.HasValue AndAlso Not h.idLiquidacionAgente.HasValue AndAlso h.TotalComisionAgente <> 0).
            OrderBy(Function(h) h.idCodigoAgente).ThenBy(Function(h) h.fechaIncorporacion).ToList
    End Function

    ' The receipts of q as ve_recibos, filtered by a System.Linq.Dynamic expression over ve_recibos' fields when given.
    Public Function Obtiene_ve_recibos(q As IQueryable(Of recibos), CamposBusqueda As String, Criterios As Object()) As List(Of ve_recibos)
        ' This is an inner join on idRecibo, so a receipt of q with no row in the view is dropped,
        ' and the projection runs in the database. With ComisionReciboPrimaNeta 15 and PrimaNeta
        ' 300, PorcentajeReciboPrimaNeta is 15 * 100 / 300 = 5; with ComisionAgente 6,
        ' ComisionSeltefenPrimaNeta is 15 - 6 = 9, and a Nothing ComisionAgente counts as 0. A
        ' Nothing or zero PrimaNeta gives a Nothing percentage instead of a division by zero.
        Dim p = From r In q Join v In vf_recibosextendidos On r.idRecibo Equals v.idRecibo
                Select New ve_recibos With {.idRecibo = r.idRecibo, .idPoliza = r.idPoliza, .idAgente = r.idAgente, .idSituacion = r.idSituacion,
                    .CodigoRecibo = r.CodigoRecibo, .NumeroRecibo = r.NumeroRecibo, .NumeroPoliza = v.NumeroPoliza, .CIFTomador = v.CIFTomador, .CIFTomador2 = v.CIFTomador,
                    .Tomador = v.Tomador, .Telefono1Tomador = v.Telefono1Tomador, .Telefono2Tomador = v.Telefono2Tomador, .TelefonoMovilValido = v.TelefonoMovilValido,
                    .Matricula = v.Matricula, .BienesAsegurados = v.BienesAsegurados, .Compania = v.Compania, .Agente = v.Agente, .SubAgente = v.SubAgente,
                    .Ramo = v.Ramo, .TipoRecibo = v.TipoRecibo, .TipoPago = v.TipoPago, .CausaBaja = v.CausaBaja, .Observaciones = v.Observaciones,
                    .ObservacionesPoliza = r.polizassg.AvisosEntidades, .BloquearFacturacion = r.BloquearFacturacion,
                    .FechaEfecto = r.FechaEfecto, .FechaVencimiento = r.FechaVencimiento, .FechaFacturacion = r.FechaFacturacion, .FechaPago = r.FechaPago,
                    .FechaBaja = r.FechaBaja, .FechaRecepcionCia = r.FechaRecepcionCia, .FechaExpedicion = r.FechaInicio,
                    .FechaLiquidacionAgente = v.FechaLiquidacionAgente, .FechaLiquidacionCia = v.FechaLiquidacionCia,
                    .Año = r.FechaEfecto.Year, .Mes = r.FechaEfecto.Month, .PrimaNeta = r.PrimaNeta, .BonificacionORecargo = r.BonificacionORecargo,
                    .Consorcio = r.Consorcio, .Impuesto = r.Impuesto, .TotalRecibo = r.TotalRecibo, .TotalComision = r.TotalComision,
                    .ComisionReciboPrimaNeta = v.ComisionReciboPrimaNeta,
                    .PorcentajeReciboPrimaNeta = If(r.PrimaNeta.HasValue AndAlso r.PrimaNeta <> 0, v.ComisionReciboPrimaNeta * 100 / r.PrimaNeta, CType(Nothing, Double?)),
                    .PorcentajeComisionAgente = r.PorcentajeComisionAgente, .ComisionAgente = r.ComisionAgente,
                    .ComisionSeltefenPrimaNeta = v.ComisionReciboPrimaNeta - If(r.ComisionAgente, 0)}
        ' CamposBusqueda is a predicate over ve_recibos' property names whose @0, @1 placeholders
        ' take Criterios in order; a Nothing Criterios becomes an empty array, and a blank
        ' CamposBusqueda skips the filter.
        If Not String.IsNullOrWhiteSpace(CamposBusqueda) Then p = p.Where(CamposBusqueda, If(Criterios, New Object() {}))
        Return p.ToList
    End Function

    ''' <summary>
    ''' The query stays unexecuted so callers can filter further. With no view row, v is null and
    ''' its fields come out Nothing; with no details, ValorAmortizado, summed as Double?, is Nothing
    ''' rather than 0, and ValorResidual comes from the detail with the highest Mes.
    ''' </summary>
    Public Function Obtiene_ve_amortizacionrecibos() As IQueryable(Of ve_amortizacionrecibos)
        Return From a In amortizacionrecibos
               Let v = vf_recibosextendidos.FirstOrDefault(Function(x) x.idRecibo = a.idRecibo)
               Let ultimo = a.detallesamortizacionrecibos.OrderByDescending(Function(d) d.Mes).FirstOrDefault
               Select New ve_amortizacionrecibos With {.idAmortizacion = a.idAmortizacion, .idRecibo = a.idRecibo, .CodigoRecibo = v.CodigoRecibo,
                   .NumeroPoliza = v.NumeroPoliza, .Tomador = v.Tomador, .CIFTomador = v.CIFTomador, .NumeroCuenta = v.CodigoCia, .TotalRecibo = v.TotalRecibo, .FechaAlta = a.FechaAlta,
                   .FechaFinAmortizacion = a.FechaFinAmortizacion, .FechaBaja = v.FechaBaja,
                   .ValorAmortizado = a.detallesamortizacionrecibos.Sum(Function(d) CType(d.ValorAmortizado, Double?)), .ValorResidual = CType(ultimo.ValorResidual, Decimal?)}
    End Function

    ''' <summary>
    ''' The receipt and the account are both left-joined, so details with no view row or no matching
    ''' account still appear, with those fields Nothing. A detail yields one row per account that
    ''' matches, and an account matches when Mes lies between its year's start and end as yyyyMM: a
    ''' year running from month 7 of year Y to month 6 of Y+1 covers Y*100+7 through (Y+1)*100+6.
    ''' </summary>
    Public Function Obtiene_ve_detallesamortizacionrecibos(FechaInicio As Date?, FechaFin As Date?) As IQueryable(Of ve_detallesamortizacionrecibos)
        Dim q = From d In detallesamortizacionrecibos Join a In amortizacionrecibos On d.idAmortizacion Equals a.idAmortizacion
                Group Join vr In vf_recibosextendidos On a.idRecibo Equals CType(vr.idRecibo, Integer?) Into vs = Group
                From v In vs.DefaultIfEmpty
                From cta In cuentas.Where(Function(c) c.idEmpresaAmortizacion = v.idCompania AndAlso c.ejercicioscontables.FechaInicio.Year * 100 + c.ejercicioscontables.FechaInicio.Month <= d.Mes AndAlso
                    c.ejercicioscontables.FechaFin.Year * 100 + c.ejercicioscontables.FechaFin.Month >= d.Mes).DefaultIfEmpty
                Select New ve_detallesamortizacionrecibos With {.idDetalle = d.idDetalle, .idAmortizacion = a.idAmortizacion, .idRecibo = a.idRecibo, .CodigoRecibo = v.CodigoRecibo,
                    .Tomador = v.Tomador, .CIFTomador = v.CIFTomador, .Empresa = v.Compania, .NumeroCuenta = cta.NumeroCuenta, .DenominacionCuenta = cta.Denominacion, .Mes = d.Mes,
                    .FechaAplicacion = d.FechaAplicacion, .FechaAlta = a.FechaAlta, .FechaBaja = v.FechaBaja, .ValorAmortizado = d.ValorAmortizado,
                    .ValorAcumulado = d.ValorAcumulado, .ValorResidual = d.ValorResidual}
        ' The parts of the months (Mes, yyyyMM) from FechaInicio's to FechaFin's: those the summary lists and marks as applied.
        If FechaInicio.HasValue Then
            ' The day of FechaInicio is ignored, so any day selects its whole month, inclusive.
            Dim fi = FechaInicio.Value.Year * 100 + FechaInicio.Value.Month
            q = q.Where(Function(x) x.Mes >= fi)
        End If
        If FechaFin.HasValue Then
            ' The limit is inclusive: every detail of FechaFin's month is kept, whatever its day.
            Dim ff = FechaFin.Value.Year * 100 + FechaFin.Value.Month
            q = q.Where(Function(x) x.Mes <= ff)
        End If
        Return q
    End Function

    ''' <summary>
    ''' An entity with no principal address, or with an unknown town code, still appears, with the
    ''' address, town or province fields Nothing.
    ''' </summary>
    Public Function Obtiene_ve_entidades() As IQueryable(Of ve_entidades)
        Return From e In entidades
               Let d = direcciones.FirstOrDefault(Function(x) x.idDireccion = e.idDireccionPrincipal)
               Let m = municipios.FirstOrDefault(Function(x) x.CodigoMunicipio = d.CodigoMunicipio)
               Select New ve_entidades With {.idEntidad = e.idEntidad, .RazonSocial = e.RazonSocial, .CIF = e.CIF, .Telefono1 = e.Telefono1, .Telefono2 = e.Telefono2,
                   .Email = e.Email, .Direccion = d.Direccion, .CodigoPostal = d.CodigoPostal, .Poblacion = m.Nombre, .Provincia = m.provincias.Nombre,
                   .FechaNacimiento = e.FechaNacimiento, .EsTaller = e.EsTaller, .EsProveedor = e.EsProveedor, .EsClienteSG = e.EsClienteSG}
    End Function

    ' The municipality code whose name best matches Municipio among the postal code's municipalities (codigospostales)
    ' or, failing those, among its province's (first two digits): same name ignoring case, accents and punctuation, then
    ' a name containing the other, then the closest by edit distance. Exacto = True accepts only the first kind.
    Public Function ObtieneCodigoMunicipioMasCoincidente(CodigoPostal As String, Municipio As String, Exacto As Boolean) As String
        ' A Nothing postcode is treated as empty, and surrounding spaces are removed before
        ' matching.
        Dim cp = If(CodigoPostal, "").Trim
        Dim buscado = NormalizaNombre(Municipio)
        ' A postcode shorter than two characters, or a name that normalises to nothing, returns
        ' Nothing without querying.
        If cp.Length < 2 OrElse buscado = "" Then Return Nothing
        Dim prov = cp.Substring(0, 2)
        ' The lists are brought into memory because NormalizaNombre and Distancia run only in
        ' .NET, not in SQL.
        Dim delCP = (From c In codigospostales Join m In municipios On c.CodigoMunicipio Equals m.CodigoMunicipio Where c.CodigoPostal = cp Select m).ToList
        ' The postcode's list is tried first. With Exacto = False, a list with any usable name
        ' always yields a match through the edit-distance fallback, so the province list is
        ' reached only when the postcode list has none; with Exacto = True it is reached whenever
        ' no name is identical.
        For Each lista In {delCP, municipios.Where(Function(m) m.CodigoProvincia = prov).ToList}
            Dim r = MunicipioMasCoincidente(lista, buscado, Exacto)
            If r IsNot Nothing Then Return r
        Next
        Return Nothing
    End Function

    Private Shared Function MunicipioMasCoincidente(lista As List(Of municipios), buscado As String, SoloIgual As Boolean) As String
        ' Each name is normalised once, and names that normalise to empty are left out.
        Dim n = lista.Select(Function(m) New With {m.CodigoMunicipio, .N = NormalizaNombre(m.Nombre)}).Where(Function(x) x.N <> "").ToList
        Dim igual = n.FirstOrDefault(Function(x) x.N = buscado)
        If igual IsNot Nothing Then Return igual.CodigoMunicipio
        If SoloIgual OrElse n.Count = 0 Then Return Nothing
        ' Containment in either direction counts, and the closest length wins: for "VILLA NUEVA",
        ' "VILLA NUEVA ALTA" (5 longer) beats "VILLA NUEVA DEL RIO" (8 longer).
        Dim contiene = n.Where(Function(x) x.N.Contains(buscado) OrElse buscado.Contains(x.N)).OrderBy(Function(x) Math.Abs(x.N.Length - buscado.Length)).FirstOrDefault
        If contiene IsNot Nothing Then Return contiene.CodigoMunicipio
        ' The list is non-empty here, so First cannot throw, and ties keep the list's order.
        Return n.OrderBy(Function(x) Distancia(x.N, buscado)).First.CodigoMunicipio
    End Function

    ''' <summary>
    ''' FormD splits accented letters into base letter and mark, and the marks are dropped, so "Á"
    ''' and "Ñ" compare as "A" and "N". Any other run of non-alphanumerics becomes one space:
    ''' "Ávila, (Ciudad)" gives "AVILA CIUDAD".
    ''' </summary>
    Friend Shared Function NormalizaNombre(s As String) As String
        If String.IsNullOrWhiteSpace(s) Then Return ""
        Dim sb As New StringBuilder
        For Each ch In s.Normalize(NormalizationForm.FormD).ToUpperInvariant
            Dim cat = CharUnicodeInfo.GetUnicodeCategory(ch)
            If Char.IsLetterOrDigit(ch) Then
                sb.Append(ch)
            ElseIf cat <> UnicodeCategory.NonSpacingMark AndAlso sb.Length > 0 AndAlso sb(sb.Length - 1) <> " "c Then
                sb.Append(" "c)
            End If
        Next
        Return sb.ToString.Trim
    End Function

    ''' <summary>
    ''' This is edit distance with cost 1 for each insertion, deletion or substitution, where d(i,
    ''' j) is the distance between the first i characters of a and the first j of b; "CASA" against
    ''' "CASO" gives 1, and "SOTO" against "SOTOS" gives 1.
    ''' </summary>
    Private Shared Function Distancia(a As String, b As String) As Integer
        ' VB array bounds are inclusive, so the table has (a.Length + 1) × (b.Length + 1) cells,
        ' one row and column for the empty prefix.
        Dim d(a.Length, b.Length) As Integer
        ' The distance from a prefix to the empty string is its length, which seeds the first
        ' column and row.
        For i = 0 To a.Length : d(i, 0) = i : Next
        For j = 0 To b.Length : d(0, j) = j : Next
        For i = 1 To a.Length
            For j = 1 To b.Length
                d(i, j) = Math.Min(Math.Min(d(i - 1, j) + 1, d(i, j - 1) + 1), d(i - 1, j - 1) + If(a(i - 1) = b(j - 1), 0, 1))
            Next
        Next
        Return d(a.Length, b.Length)
    End Function
End Class
