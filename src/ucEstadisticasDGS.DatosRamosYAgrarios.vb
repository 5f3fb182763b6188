' Builds one DatosEstRamoDGS summary for the statistics control, either from receipt rows
' (optionally limited to a set of ramos) or from agrarian policies. Both methods split amounts
' between PF and PJ by whether the policyholder's CIF passes EsCIFValido. They sum premiums and
' commissions and express each sum as a percentage of totals the caller passes in. The caller must
' therefore compute those PF and PJ totals before calling, and no state is kept between calls.
' Every amount and percentage is rounded to two decimals with midpoints away from zero, so 0.125
' becomes 0.13.
Imports bdGestionSeltefen
Imports DevExpress.Xpf.Spreadsheet
Imports DevExpress.XtraSpreadsheet.Commands
Imports tsl5.tsCAMPOS
Imports tsl5.AccionesBotones
Imports tsl5.Extensiones

Partial Public Class ucEstadisticasDGS
    Inherits tsWPF.tsUserControl

    ''' <summary>
    ''' Summarises receipt rows. The nueva producción figures use only rows whose idTipo is idTRE,
    ''' idTRES or idTREX; every other figure uses all the filtered rows.
    ''' </summary>
    Friend Function ObtieneDatosEstRamosDGS(lr As List(Of vf_recibosextendidos), lramos As List(Of Integer),
                                                        PrimaTotalPF As Double, PrimaTotalPJ As Double,
                                                        PrimaTotalNuevaProduccionPF As Double,
                                                        PrimaTotalNuevaProduccionPJ As Double) As DatosEstRamoDGS
        Try
            ObtieneDatosEstRamosDGS = New DatosEstRamoDGS
            Dim lrAux As List(Of vf_recibosextendidos)
            ' An empty lramos list means no filter, so every row in lr is counted.
            If lramos.Count > 0 Then
                lrAux = lr.Where(Function(x) lramos.Contains(x.idRamo)).ToList()
            Else
                lrAux = lr
            End If
            ' Taken from lrAux rather than lr, so a ramo filter also restricts new production.
            Dim lrNuevaProduccion As List(Of vf_recibosextendidos) = lrAux.Where(Function(x) x.idTipo = idTRE OrElse x.idTipo = idTRES OrElse x.idTipo = idTREX).ToList()
            With ObtieneDatosEstRamosDGS
                .PrimasDevengadasTotal = Math.Round(lrAux.Sum(Function(x) x.PrimaNeta.Value), 2, MidpointRounding.AwayFromZero)
                ' A row counts as PJ when EsCIFValido is true for its CIFTomador and as PF
                ' otherwise, so the two groups are disjoint. Because each sum is rounded
                ' separately, PF plus PJ can differ from the total by a cent. Reading .Value on a
                ' null PrimaNeta or TotalComision throws, which ends in the Catch below.
                .PrimasDevengadasPF = Math.Round(lrAux.Where(Function(x) Not x.CIFTomador.EsCIFValido()).Sum(Function(x) x.PrimaNeta.Value), 2, MidpointRounding.AwayFromZero)
                .PrimasDevengadasPJ = Math.Round(lrAux.Where(Function(x) x.CIFTomador.EsCIFValido()).Sum(Function(x) x.PrimaNeta.Value), 2, MidpointRounding.AwayFromZero)


                ' Example: PrimasDevengadasTotal 250 with PrimaTotalPF 600 and PrimaTotalPJ 400
                ' gives 250*100/1000 = 25.00. This is Double division, so a zero total yields
                ' Infinity or NaN instead of raising an exception.
                .PorcentajePrimasTotal = Math.Round(.PrimasDevengadasTotal * 100 / (PrimaTotalPF + PrimaTotalPJ), 2, MidpointRounding.AwayFromZero)
                .PorcentajePrimasPF = Math.Round(.PrimasDevengadasPF * 100 / PrimaTotalPF, 2, MidpointRounding.AwayFromZero)
                .PorcentajePrimasPJ = Math.Round(.PrimasDevengadasPJ * 100 / PrimaTotalPJ, 2, MidpointRounding.AwayFromZero)

                .ComisionesDevengadasTotal = Math.Round(lrAux.Sum(Function(x) x.TotalComision.Value), 2, MidpointRounding.AwayFromZero)
                .ComisionesDevengadasPF = Math.Round(lrAux.Where(Function(x) Not x.CIFTomador.EsCIFValido()).Sum(Function(x) x.TotalComision.Value), 2, MidpointRounding.AwayFromZero)
                .ComisionesDevengadasPJ = Math.Round(lrAux.Where(Function(x) x.CIFTomador.EsCIFValido()).Sum(Function(x) x.TotalComision.Value), 2, MidpointRounding.AwayFromZero)

                ' Honorarios are set to 0 in both methods; no source amount feeds them.
                .HonorariosProfesionalesTotal = 0

                .PrimasDevengadasNuevaProduccion = Math.Round(lrNuevaProduccion.Sum(Function(x) x.PrimaNeta.Value), 2, MidpointRounding.AwayFromZero)
                .PrimasDevengadasNuevaProduccionPF = Math.Round(lrNuevaProduccion.Where(Function(x) Not x.CIFTomador.EsCIFValido()).Sum(Function(x) x.PrimaNeta.Value), 2, MidpointRounding.AwayFromZero)
                .PrimasDevengadasNuevaProduccionPJ = Math.Round(lrNuevaProduccion.Where(Function(x) x.CIFTomador.EsCIFValido()).Sum(Function(x) x.PrimaNeta.Value), 2, MidpointRounding.AwayFromZero)

                .PorcentajePrimasNuevaProduccion = Math.Round(.PrimasDevengadasNuevaProduccion * 100 / (PrimaTotalNuevaProduccionPF + PrimaTotalNuevaProduccionPJ), 2, MidpointRounding.AwayFromZero)
                .PorcentajePrimasNuevaProduccionPF = Math.Round(.PrimasDevengadasNuevaProduccionPF * 100 / PrimaTotalNuevaProduccionPF, 2, MidpointRounding.AwayFromZero)
                .PorcentajePrimasNuevaProduccionPJ = Math.Round(.PrimasDevengadasNuevaProduccionPJ * 100 / PrimaTotalNuevaProduccionPJ, 2, MidpointRounding.AwayFromZero)

                .ComisionesDevengadasNuevaProduccion = Math.Round(lrNuevaProduccion.Sum(Function(x) x.TotalComision.Value), 2, MidpointRounding.AwayFromZero)
                .ComisionesDevengadasNuevaProduccionPF = Math.Round(lrNuevaProduccion.Where(Function(x) Not x.CIFTomador.EsCIFValido()).Sum(Function(x) x.TotalComision.Value), 2, MidpointRounding.AwayFromZero)
                .ComisionesDevengadasNuevaProduccionPJ = Math.Round(lrNuevaProduccion.Where(Function(x) x.CIFTomador.EsCIFValido()).Sum(Function(x) x.TotalComision.Value), 2, MidpointRounding.AwayFromZero)

                .HonorariosProfesionalesNuevaProduccion = 0
            End With
        Catch ex As Exception
            ' Wraps any failure in a plain Exception with the same message and the original as
            ' InnerException, so callers see only the Exception type.
            Throw New Exception(ex.Message, ex)
        End Try
    End Function

    ''' <summary>
    ''' Agrarian version. Premiums come from primaComercialNeta, commissions from totalComisiones,
    ''' and the PF/PJ split from the CIF of entidades1. There is no ramo or type filter here.
    ''' </summary>
    Friend Function ObtieneDatosEstDGSAgrarios(lr As List(Of polizasagrario),
                                                        PrimaTotalPF As Double, PrimaTotalPJ As Double,
                                                        PrimaTotalNuevaProduccionPF As Double,
                                                        PrimaTotalNuevaProduccionPJ As Double) As DatosEstRamoDGS
        Try
            ObtieneDatosEstDGSAgrarios = New DatosEstRamoDGS
            With ObtieneDatosEstDGSAgrarios
                .PrimasDevengadasTotal = Math.Round(lr.Sum(Function(x) x.primaComercialNeta.Value), 2, MidpointRounding.AwayFromZero)
                .PrimasDevengadasPF = Math.Round(lr.Where(Function(X) Not X.entidades1.CIF.EsCIFValido()).Sum(Function(x) x.primaComercialNeta.Value), 2, MidpointRounding.AwayFromZero)
                .PrimasDevengadasPJ = Math.Round(lr.Where(Function(X) X.entidades1.CIF.EsCIFValido()).Sum(Function(x) x.primaComercialNeta.Value), 2, MidpointRounding.AwayFromZero)

                .PorcentajePrimasTotal = Math.Round(.PrimasDevengadasTotal * 100 / (PrimaTotalPF + PrimaTotalPJ), 2, MidpointRounding.AwayFromZero)
                .PorcentajePrimasPF = Math.Round(.PrimasDevengadasPF * 100 / PrimaTotalPF, 2, MidpointRounding.AwayFromZero)
                .PorcentajePrimasPJ = Math.Round(.PrimasDevengadasPJ * 100 / PrimaTotalPJ, 2, MidpointRounding.AwayFromZero)

                .ComisionesDevengadasTotal = Math.Round(lr.Sum(Function(x) x.totalComisiones.Value), 2, MidpointRounding.AwayFromZero)
                .ComisionesDevengadasPF = Math.Round(lr.Where(Function(X) Not X.entidades1.CIF.EsCIFValido()).Sum(Function(x) x.totalComisiones.Value), 2, MidpointRounding.AwayFromZero)
                .ComisionesDevengadasPJ = Math.Round(lr.Where(Function(X) X.entidades1.CIF.EsCIFValido()).Sum(Function(x) x.totalComisiones.Value), 2, MidpointRounding.AwayFromZero)

                .HonorariosProfesionalesTotal = 0

                ' Every agrarian policy in lr counts as new production, so these copy the already
                ' rounded totals instead of summing again.
                .PrimasDevengadasNuevaProduccion = .PrimasDevengadasTotal
                .PrimasDevengadasNuevaProduccionPF = .PrimasDevengadasPF
                .PrimasDevengadasNuevaProduccionPJ = .PrimasDevengadasPJ

                ' The new-production amounts equal the overall ones, but they are divided by the
                ' new-production totals passed in. The percentages therefore differ from
                ' PorcentajePrimas* unless the caller's totals match.
                .PorcentajePrimasNuevaProduccion = Math.Round(.PrimasDevengadasNuevaProduccion * 100 / (PrimaTotalNuevaProduccionPF + PrimaTotalNuevaProduccionPJ), 2, MidpointRounding.AwayFromZero)
                .PorcentajePrimasNuevaProduccionPF = Math.Round(.PrimasDevengadasNuevaProduccionPF * 100 / PrimaTotalNuevaProduccionPF, 2, MidpointRounding.AwayFromZero)
                .PorcentajePrimasNuevaProduccionPJ = Math.Round(.PrimasDevengadasNuevaProduccionPJ * 100 / PrimaTotalNuevaProduccionPJ, 2, MidpointRounding.AwayFromZero)


                ' Commissions follow the same rule: the new-production values are copies of the
                ' overall rounded sums.
                .ComisionesDevengadasNuevaProduccion = .ComisionesDevengadasTotal
                .ComisionesDevengadasNuevaProduccionPF = .ComisionesDevengadasPF
                .ComisionesDevengadasNuevaProduccionPJ = .ComisionesDevengadasPJ

                .HonorariosProfesionalesNuevaProduccion = 0
            End With
        Catch ex As Exception
            Throw New Exception(ex.Message, ex)
        End Try
    End Function


End Class
