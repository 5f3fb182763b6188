Imports System.Data.SqlClient
Imports bdGestionSeltefen
Imports DevExpress.XtraPrinting
Imports tsl5.Extensiones

Partial Public Class UtilidadesXMLCorredores
    ''' <summary>
    ''' Every total is computed here, once, for the given year. Later changes in the database
    ''' are not reflected until a new instance is built.
    ''' </summary>
    Public Sub New(_bd As gestionseltefenEntities, _annoAct As Integer)
        bd = _bd
        RamosVida = (From x In bd.ramos Where x.enumeraciones1.Descripcion.StartsWith("VIDA") Select X.idRamo).ToList
        lCias = bd.companias.ToList
        AnnoAct = _annoAct
        ' First throws if no agent or enumeration with the code exists, so these rows must be
        ' present before construction.
        idAgSevilla = (From x In bd.agentes Where x.Codigo = "1").First.idAgente
        idAgAntequera = (From x In bd.agentes Where x.Codigo = "2").First.idAgente
        idTRE = (From x In bd.enumeraciones Where x.Codigo = "TRC.E").First.idEnumeracion
        idTRES = (From x In bd.enumeraciones Where x.Codigo = "TRC.ES").First.idEnumeracion
        idTREX = (From x In bd.enumeraciones Where x.Codigo = "TRC.EX").First.idEnumeracion
        idCobroCia = (From x In bd.enumeraciones Where x.Codigo = "TIPP.CIA").First.idEnumeracion

        ' Cancelled receipts are left out. A receipt counts if it was billed this year to an
        ' agent, or took effect this year and was collected by the company.
        Me.lrs = (From x In bd.vf_recibosextendidos Where x.FechaBaja Is Nothing AndAlso
                      ((x.FechaFacturacion IsNot Nothing AndAlso x.FechaFacturacion.Value.Year = AnnoAct AndAlso x.idAgente.HasValue) OrElse
                       (x.FechaEfecto.Year = AnnoAct And (x.idTipoPago IsNot Nothing AndAlso x.idTipoPago = idCobroCia)))).ToList
        ' The includes load the policyholder entity up front, so the CIF checks below need no
        ' query per policy.
        Me.lpas = (From x In bd.polizasagrario.Include("agentes.direcciones").Include("companias").Include("entidades1.direcciones1") Where x.anoContable IsNot Nothing AndAlso x.anoContable = AnnoAct).ToList

        Dim lm, ld As List(Of vf_recibosextendidos)
        Dim lmp, ldp As List(Of polizasagrario)
        ' The two CIF tests are complements, so each receipt lands in exactly one list:
        ' individuals (lm) or companies (ld).
        lm = lrs.Where(Function(x) Not x.CIFTomador.EsCIFValido).ToList
        ld = lrs.Where(Function(x) x.CIFTomador.EsCIFValido).ToList

        lmp = Me.lpas.Where(Function(x) Not x.entidades1.CIF.EsCIFValido).ToList
        ldp = Me.lpas.Where(Function(x) x.entidades1.CIF.EsCIFValido).ToList


#Region "Prima total PF recibos"
        RamosVida = (From x In bd.ramos Where x.enumeraciones1.Descripcion.StartsWith("VIDA") Select X.idRamo).ToList
        lCias = bd.companias.ToList
        Dim sumMesasPF = (From x In lm Where RamosVida.Contains(x.idRamo)
                          Select x.PrimaNeta).Sum
        Dim SumDepAdmPF = (From x In ld Where RamosVida.Contains(x.idRamo)
                           Select x.PrimaNeta).Sum

        Dim sumPF = lm.Sum(Function(x) x.PrimaNeta)

        Dim SumMesasPFP = (From x In lmp Select x.primaComercialNeta).Sum
        Dim totalpf = sumPF + SumMesasPFP
        ' This is non-life premium for individuals: receipts plus agricultural premiums, minus
        ' life receipts. Example: 1000 in receipts with 300 life, plus 200 agricultural, gives
        ' 900.
        PrimaTotalPF = totalpf - sumMesasPF
#End Region
#Region "Prima total PJ recibos"

        Dim SumDepAdmPJ = (From x In ld Select x.PrimaNeta).Sum
        Dim SumDepAdmPJp = (From x In ldp Select x.primaComercialNeta).Sum
        Dim totalpj = SumDepAdmPJ + SumDepAdmPJp
        PrimaTotalPJ = totalpj - SumDepAdmPF

#End Region

#Region "Prima Total PF Ente recibos"
        Dim sumDepEnteEx = (From x In lm Where (x.idTipo = idTRE Or x.idTipo = idTRES Or x.idTipo = idTREX) And RamosVida.Contains(x.idRamo)
                            Select x.PrimaNeta).Sum
        Dim sumDepAdmEnteEx = (From x In ld Where (x.idTipo = idTRE Or x.idTipo = idTRES Or x.idTipo = idTREX) And RamosVida.Contains(x.idRamo)
                               Select x.PrimaNeta).Sum
        Dim sumMesasEnte = (From x In lm Where x.idTipo = idTRE Or x.idTipo = idTRES Or x.idTipo = idTREX
                            Select x.PrimaNeta).Sum
        Dim sumDepAdmEnte = (From x In ld Where x.idTipo = idTRE Or x.idTipo = idTRES Or x.idTipo = idTREX
                             Select x.PrimaNeta).Sum

#End Region

#Region "PrimaTotalNPPPF"
        Dim SumMesasNPP = (From x In lmp Select x.primaComercialNeta).Sum
        Dim SumDepAdmNPP = (From x In ldp Select x.primaComercialNeta).Sum
        Dim totalnppf = sumMesasEnte + SumMesasNPP
        ' This is the TRC-type receipts plus agricultural premiums, minus the life TRC-type
        ' receipts.
        PrimaTotalNPPF = totalnppf - sumDepEnteEx
        Dim totalnppj = sumDepAdmEnte + SumDepAdmNPP
        PrimaTotalNPPJ = totalnppj - sumDepAdmEnteEx
#End Region

        Dim tipoAsiento As Integer = 2
        Dim fechaIni = New Date(AnnoAct, 1, 1)
        Dim fechaFin = New Date(AnnoAct, 12, 31)
        ' Account numbers are strings, so the prefix test takes every account starting with 6
        ' or 7. Entries are grouped per full account number.
        rsa = bd.apuntes.Include("cuentas").Where(Function(x) x.asientos.Tipo <> tipoAsiento And
                                                      x.asientos.Fecha >= fechaIni And
                                                      x.asientos.Fecha <= fechaFin And
                                                      (x.cuentas.NumeroCuenta.StartsWith("6") Or x.cuentas.NumeroCuenta.StartsWith("7"))).
                                             GroupBy(Function(x) x.cuentas.NumeroCuenta).ToList
    End Sub


End Class
