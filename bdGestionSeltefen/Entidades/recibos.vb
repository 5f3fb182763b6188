Imports System.Xml.Serialization

Partial Public Class recibos
    ''' <summary>
    ''' Primary key. liquidacionescompaniasrecibos, regularizacionespagosagentes and the other child
    ''' collections at the end point here.
    ''' </summary>
    <Key> Public Property idRecibo As Integer
    ''' <summary>
    ''' BaseComisionAgente, ComisionAgente, PrimaNeta, TotalComision and TotalRecibo are nullable
    ''' Doubles. DiferenciaComision and ImporteTexto read them with GetValueOrDefault, so Nothing
    ''' counts as 0.
    ''' </summary>
    Public Property BaseComisionAgente As Double?
    Public Property BloquearFacturacion As Boolean
    Public Property BonificacionORecargo As Decimal?
    Public Property CodigoRecibo As String
    Public Property ComisionAgente As Double?
    Public Property Consorcio As Decimal?
    Public Property FechaAsientoDevueltoBanco As Date?
    Public Property FechaAsientoDevueltoCia As Date?
    Public Property FechaAsientoLiquidacionCia As Date?
    ''' <summary>
    ''' FechaBaja, FechaDevolucionBanco and FechaPago are the only inputs to Estado below.
    ''' </summary>
    Public Property FechaBaja As Date?
    Public Property FechaDevolucionBanco As Date?
    Public Property FechaEfecto As Date
    Public Property FechaFacturacion As Date?
    Public Property FechaFin As Date?
    Public Property FechaImpresionTalon As Date?
    Public Property FechaInicio As Date
    Public Property FechaModificacion As Date
    Public Property FechaPago As Date?
    Public Property FechaRecepcionCia As Date?
    Public Property FechaVencimiento As Date
    Public Property IBAN As String
    Public Property IBANCorrecto As Boolean
    Public Property idAgente As Integer?
    Public Property idAsientoDevueltoBanco As Integer?
    Public Property idAsientoFacturacion As Integer?
    Public Property idCausaBaja As Integer?
    Public Property idCausaDevolucion As Integer?
    ''' <summary>
    ''' idPoliza is required, so every receipt belongs to one polizassg row.
    ''' </summary>
    Public Property idPoliza As Integer
    Public Property idRemesa As Integer?
    Public Property idSituacion As Integer?
    Public Property idSubagente As Integer?
    Public Property idTipo As Integer
    Public Property idTipoPago As Integer?
    Public Property idUsuario As Integer?
    Public Property Impuesto As Decimal?
    ''' <summary>
    ''' LiquidoCia is the only non-nullable Decimal amount in the class.
    ''' </summary>
    Public Property LiquidoCia As Decimal
    Public Property NumeroRecibo As String
    Public Property PorcentajeComisionAgente As Double
    Public Property PrimaNeta As Double?
    Public Property SeltefenComisionTotal As Decimal?
    Public Property Sobrecomision As Decimal?
    Public Property RecargoExterno As Decimal?
    Public Property TipoRecibo As String
    Public Property TotalComision As Double?
    Public Property TotalRecibo As Double?
    Public Property idAgrupacionRecibosSepa As Integer?
    Public Property idRecibosSEPA As Integer?
    Public Property NumeroSuplemento As String
    ''' <summary>
    ''' XmlIgnore keeps navigations and collections out of XmlSerializer output. XmlSerializer also
    ''' skips the read-only computed properties below, since it needs a setter.
    ''' </summary>
    <XmlIgnore> <ForeignKey("idAgente")> Public Overridable Property agentes As agentes
    ''' <summary>
    ''' There are three enumeraciones links: enumeraciones1 by the required idTipo, enumeraciones2
    ''' by idTipoPago, and enumeraciones3 by idCausaBaja, which CausaBaja reads.
    ''' </summary>
    <XmlIgnore> <ForeignKey("idTipo")> Public Overridable Property enumeraciones1 As enumeraciones
    <XmlIgnore> <ForeignKey("idTipoPago")> Public Overridable Property enumeraciones2 As enumeraciones
    <XmlIgnore> <ForeignKey("idCausaBaja")> Public Overridable Property enumeraciones3 As enumeraciones
    <XmlIgnore> <ForeignKey("idAgrupacionRecibosSepa")> Public Overridable Property detallesagrupacionrecibossepa As detallesagrupacionrecibossepa
    <XmlIgnore> <ForeignKey("idPoliza")> Public Overridable Property polizassg As polizassg
    <XmlIgnore> <ForeignKey("idRemesa")> Public Overridable Property remesas As remesas
    <XmlIgnore> <ForeignKey("idSubagente")> Public Overridable Property subagentes As subagentes
    <XmlIgnore> <InverseProperty("recibos")> Public Overridable Property documentospolizassg As ICollection(Of documentospolizassg) = New HashSet(Of documentospolizassg)
    <XmlIgnore> <InverseProperty("recibos")> Public Overridable Property liquidacionesagenterecibos As ICollection(Of liquidacionesagenterecibos) = New HashSet(Of liquidacionesagenterecibos)
    <XmlIgnore> <InverseProperty("recibos")> Public Overridable Property gestionesrecibos As ICollection(Of gestionesrecibos) = New HashSet(Of gestionesrecibos)
    <XmlIgnore> <InverseProperty("recibos")> Public Overridable Property liquidacionescompaniasrecibos As ICollection(Of liquidacionescompaniasrecibos) = New HashSet(Of liquidacionescompaniasrecibos)
    <XmlIgnore> <InverseProperty("recibos")> Public Overridable Property regularizacionespagosagentes As ICollection(Of regularizacionespagosagentes) = New HashSet(Of regularizacionespagosagentes)

    ' Values computed from the receipt's own fields (IBANCorrecto is set on each save: gestionseltefenEntities.SaveChanges).
    Public Enum EstadoReciboEnum
        ''' <summary>
        ''' In declared order, the values run from Pendiente_de_cobro as 0 to Anulado as 3. Estado
        ''' tests them in the reverse of this order.
        ''' </summary>
        Pendiente_de_cobro
        Cobrado
        Devuelto_por_el_banco
        Anulado
    End Enum

    ' Cancelled, returned by the bank, paid, or still to collect, in that order.
    <NotMapped> Public ReadOnly Property Estado As EstadoReciboEnum
        Get
            ' Cancellation takes priority over everything else: a receipt with both FechaBaja and
            ' FechaPago set is Anulado.
            If FechaBaja.HasValue Then Return EstadoReciboEnum.Anulado
            ' A bank return outranks payment, so a receipt with both FechaDevolucionBanco and
            ' FechaPago set is Devuelto_por_el_banco.
            If FechaDevolucionBanco.HasValue Then Return EstadoReciboEnum.Devuelto_por_el_banco
            ' With none of the three dates set, the receipt is Pendiente_de_cobro.
            Return If(FechaPago.HasValue, EstadoReciboEnum.Cobrado, EstadoReciboEnum.Pendiente_de_cobro)
        End Get
    End Property

    ''' <summary>
    ''' This returns the description of the enumeraciones3 row. The ?. makes it Nothing instead of
    ''' throwing when no such row is linked.
    ''' </summary>
    <NotMapped> Public ReadOnly Property CausaBaja As String
        Get
            Return enumeraciones3?.Descripcion
        End Get
    End Property

    ' The agent's commission on the receipt less the one the agent's conditions give now. The conditions are those of
    ' comisionesagentes for the insurer and line, else for the line, else for the insurer, else the agent's general ones;
    ' the rate is the one up to the limit or above it by net premium. The base is the total commission when negative,
    ' otherwise BaseComisionAgente (the total when 0) capped at the total.
    <NotMapped> Public ReadOnly Property DiferenciaComision As Decimal
        Get
            ' Both navigations are read here, and with Entity Framework lazy loading each access
            ' may query the database. If either is missing, the difference is 0.
            Dim p = polizassg, ag = agentes
            If p Is Nothing OrElse ag Is Nothing Then Return 0D
            ' FirstOrDefault takes the first match in the collection's enumeration order. If
            ' several rows match the same rule, which one wins depends on that order.
            Dim l = ag.comisionesagentes
            ' This is the most specific rule: both idCompania and idRamo equal the policy's
            ' values.
            Dim c = l.FirstOrDefault(Function(x) x.idCompania.HasValue AndAlso x.idCompania.Value = p.idCompania AndAlso x.idRamo.HasValue AndAlso x.idRamo.Value = p.idRamo)
            ' Line-only rule: idCompania must be empty, so a row for a different insurer never
            ' matches here.
            If c Is Nothing Then c = l.FirstOrDefault(Function(x) Not x.idCompania.HasValue AndAlso x.idRamo.HasValue AndAlso x.idRamo.Value = p.idRamo)
            ' Insurer-only rule: idRamo must be empty. A row with both ids empty matches none of
            ' the three rules, so the agent's own fields are used instead.
            If c Is Nothing Then c = l.FirstOrDefault(Function(x) Not x.idRamo.HasValue AndAlso x.idCompania.HasValue AndAlso x.idCompania.Value = p.idCompania)
            ' A missing PrimaNeta counts as 0, which is at or below any non-negative limit.
            Dim prima = PrimaNeta.GetValueOrDefault()
            ' A premium equal to the limit takes the lower band. For example, with Limite 1000, a
            ' premium of 1000 uses ComisionMenorIgualLimiteEmision and 1000.01 uses
            ' ComisionMayorLimiteEmision. A missing limit counts as 0, so any positive premium
            ' takes the upper band.
            Dim porcentaje = If(c IsNot Nothing, If(prima <= CDbl(c.Limite.GetValueOrDefault()), c.ComisionMenorIgualLimiteEmision, c.ComisionMayorLimiteEmision),
                If(prima <= ag.LimiteCondicionesGenerales.GetValueOrDefault(), ag.ComisionMenorIgualLimiteEmision, ag.ComisionMayorLimiteEmision))
            ' A missing TotalComision or BaseComisionAgente counts as 0.
            Dim total = TotalComision.GetValueOrDefault(), b = BaseComisionAgente.GetValueOrDefault()
            ' Some cases: total 100 with b 0 gives base 100; total 100 with b 80 gives 80; total
            ' 100 with b 150 gives 100; total -40 gives -40 whatever b is; total 100 with b -10
            ' gives -10.
            Dim base = If(total < 0, total, Math.Min(If(b = 0, total, b), total))
            ' With base 80 and rate 12.5 the expected commission is 10.00, so a ComisionAgente of
            ' 12 returns 2. Rounding to two decimals goes half away from zero, so 0.125 becomes
            ' 0.13 and -0.125 becomes -0.13.
            Return CDec(ComisionAgente.GetValueOrDefault() - Math.Round(base * porcentaje / 100, 2, MidpointRounding.AwayFromZero))
        End Get
    End Property

    ' For the duplicate plates list: the due date as yyyyMMdd and the total with two decimals.
    <NotMapped> Public ReadOnly Property VencimientoTexto As String
        Get
            ' The format is a four-digit year, then a two-digit month and day, with no separators,
            ' so the text sorts in date order.
            Return FechaVencimiento.ToString("yyyyMMdd")
        End Get
    End Property

    <NotMapped> Public ReadOnly Property ImporteTexto As String
        Get
            ' A missing TotalRecibo prints as "0.00". InvariantCulture forces a dot decimal
            ' separator with no grouping, so 1234.5 gives "1234.50".
            Return TotalRecibo.GetValueOrDefault().ToString("0.00", Globalization.CultureInfo.InvariantCulture)
        End Get
    End Property
End Class
