' Loads one accounting year's receipts, agricultural policies and ledger entries from the entity
' context into fields. Receipts and policies are split into individuals and companies by whether
' the policyholder's CIF passes EsCIFValido. Four premium totals come from those lists: total and
' new-production premium for each group, with life-branch receipt premium subtracted. Order
' matters: AnnoAct and idCobroCia are read by the receipt query, so they are assigned before it.
Imports System.Data.SqlClient
Imports bdGestionSeltefen
Imports DevExpress.XtraPrinting
Imports tsl5.Extensiones

Partial Public Class UtilidadesXMLCorredores
    Public Sub New(_bd As gestionseltefenEntities, _annoAct As Integer)
        bd = _bd
        RamosVida = (From x In bd.ramos Where x.enumeraciones1.Descripcion.StartsWith("VIDA") Select X.idRamo).ToList
        lCias = bd.companias.ToList
        AnnoAct = _annoAct
        ' First throws if no agent has code "1", so construction fails unless every agent and
        ' enumeration code looked up here exists.
        idAgSevilla = (From x In bd.agentes Where x.Codigo = "1").First.idAgente
        idAgAntequera = (From x In bd.agentes Where x.Codigo = "2").First.idAgente
        idTRE = (From x In bd.enumeraciones Where x.Codigo = "TRC.E").First.idEnumeracion
        idTRES = (From x In bd.enumeraciones Where x.Codigo = "TRC.ES").First.idEnumeracion
        idTREX = (From x In bd.enumeraciones Where x.Codigo = "TRC.EX").First.idEnumeracion
        idCobroCia = (From x In bd.enumeraciones Where x.Codigo = "TIPP.CIA").First.idEnumeracion

        ' A receipt counts if it has no cancellation date and either was invoiced in AnnoAct with
        ' an agent set, or takes effect in AnnoAct and is paid by company.
        Me.lrs = (From x In bd.vf_recibosextendidos Where x.FechaBaja Is Nothing AndAlso
                      ((x.FechaFacturacion IsNot Nothing AndAlso x.FechaFacturacion.Value.Year = AnnoAct AndAlso x.idAgente.HasValue) OrElse
                       (x.FechaEfecto.Year = AnnoAct And (x.idTipoPago IsNot Nothing AndAlso x.idTipoPago = idCobroCia)))).ToList
        ' The Include paths load agents, companies and policyholder entities with their addresses
        ' along with the policies.
        Me.lpas = (From x In bd.polizasagrario.Include("agentes.direcciones").Include("companias").Include("entidades1.direcciones1") Where x.anoContable IsNot Nothing AndAlso x.anoContable = AnnoAct).ToList

        Dim lrPF, lrPJ As List(Of vf_recibosextendidos)
        Dim lpPF, lpPJ As List(Of polizasagrario)
        ' The two CIF tests are complements, so each receipt lands in exactly one list:
        ' individuals (lrPF) or companies (lrPJ).
        lrPF = lrs.Where(Function(x) Not x.CIFTomador.EsCIFValido).ToList
        lrPJ = lrs.Where(Function(x) x.CIFTomador.EsCIFValido).ToList

        ' Policies use the same complementary CIF test on the policyholder entity, so each policy
        ' lands in exactly one of lpPF or lpPJ.
        lpPF = Me.lpas.Where(Function(x) Not x.entidades1.CIF.EsCIFValido).ToList
        lpPJ = Me.lpas.Where(Function(x) x.entidades1.CIF.EsCIFValido).ToList


#Region "Prima total PF recibos"
        RamosVida = (From x In bd.ramos Where x.enumeraciones1.Descripcion.StartsWith("VIDA") Select X.idRamo).ToList
        lCias = bd.companias.ToList
        Dim primaVidaPF = (From x In lrPF Where RamosVida.Contains(x.idRamo)
                          Select x.PrimaNeta).Sum
        Dim primaVidaPJ = (From x In lrPJ Where RamosVida.Contains(x.idRamo)
                           Select x.PrimaNeta).Sum

        Dim sumPF = lrPF.Sum(Function(x) x.PrimaNeta)

        Dim primaAgrariaPF = (From x In lpPF Select x.primaComercialNeta).Sum
        Dim totalpf = sumPF + primaAgrariaPF
        ' Life premium is subtracted after adding agricultural premium; e.g. receipts 1000 (200 of
        ' them life) plus agricultural 300 gives 1300 - 200 = 1100.
        PrimaTotalPF = totalpf - primaVidaPF
#End Region
#Region "Prima total PJ recibos"

        Dim sumPJ = (From x In lrPJ Select x.PrimaNeta).Sum
        Dim primaAgrariaPJ = (From x In lpPJ Select x.primaComercialNeta).Sum
        Dim totalpj = sumPJ + primaAgrariaPJ
        PrimaTotalPJ = totalpj - primaVidaPJ

#End Region

#Region "Prima Total PF Ente recibos"
        ' New production means a receipt type of TRC.E, TRC.ES or TRC.EX.
        Dim primaVidaNuevaProduccionPF = (From x In lrPF Where (x.idTipo = idTRE Or x.idTipo = idTRES Or x.idTipo = idTREX) And RamosVida.Contains(x.idRamo)
                            Select x.PrimaNeta).Sum
        Dim primaVidaNuevaProduccionPJ = (From x In lrPJ Where (x.idTipo = idTRE Or x.idTipo = idTRES Or x.idTipo = idTREX) And RamosVida.Contains(x.idRamo)
                               Select x.PrimaNeta).Sum
        Dim primaNuevaProduccionPF = (From x In lrPF Where x.idTipo = idTRE Or x.idTipo = idTRES Or x.idTipo = idTREX
                            Select x.PrimaNeta).Sum
        Dim primaNuevaProduccionPJ = (From x In lrPJ Where x.idTipo = idTRE Or x.idTipo = idTRES Or x.idTipo = idTREX
                             Select x.PrimaNeta).Sum

#End Region

#Region "PrimaTotalNPPPF"
        ' No new-production filter applies to policies, so every agricultural policy of the year
        ' counts in both the total and the new-production figures.
        Dim primaAgrariaNuevaProduccionPF = (From x In lpPF Select x.primaComercialNeta).Sum
        Dim primaAgrariaNuevaProduccionPJ = (From x In lpPJ Select x.primaComercialNeta).Sum
        Dim totalnppf = primaNuevaProduccionPF + primaAgrariaNuevaProduccionPF
        PrimaTotalNPPF = totalnppf - primaVidaNuevaProduccionPF
        Dim totalnppj = primaNuevaProduccionPJ + primaAgrariaNuevaProduccionPJ
        PrimaTotalNPPJ = totalnppj - primaVidaNuevaProduccionPJ
#End Region

        ' Closing entries are left out so that year-end closing entries are not counted with the
        ' year's ordinary entries.
        Dim tipoAsiento As Integer = tiposasientos.Cierre
        Dim fechaIni = New Date(AnnoAct, 1, 1)
        Dim fechaFin = New Date(AnnoAct, 12, 31)
        ' Only entries in accounts whose number starts with 6 or 7 and dated from 1 January to 31
        ' December inclusive are kept, grouped by account number.
        rsa = bd.apuntes.Include("cuentas").Where(Function(x) x.asientos.Tipo <> tipoAsiento And
                                                      x.asientos.Fecha >= fechaIni And
                                                      x.asientos.Fecha <= fechaFin And
                                                      (x.cuentas.NumeroCuenta.StartsWith("6") Or x.cuentas.NumeroCuenta.StartsWith("7"))).
                                             GroupBy(Function(x) x.cuentas.NumeroCuenta).ToList
    End Sub


End Class
