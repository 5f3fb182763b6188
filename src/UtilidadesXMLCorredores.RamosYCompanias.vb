' Builds branch and company statistics for broker reporting from the class-level record list lrs.
' devolverListadoRamos reads enumeration entries whose code contains "FAMDGS" and collects the
' branch ids grouped under each entry. ObtieneDatosEstRamosDGS then sums premiums and commissions
' for those branches, split by whether the policyholder's tax id passes EsCIFValido. Each sum
' becomes two DatosRamoNoVida rows: one for traditional sales and one for new production. The
' percentages divide by the class fields PrimaTotalPF, PrimaTotalPJ, PrimaTotalNPPF and
' PrimaTotalNPPJ, so those must hold their totals before this runs.
Imports System.Data.Objects.SqlClient
Imports bdGestionSeltefen
Imports tsl5.Extensiones

Partial Public Class UtilidadesXMLCorredores

#Region "Datos Ramo"
    Public Function devolverListadoRamos() As List(Of DatosRamoNoVida)
        Dim resultado As New List(Of DatosRamoNoVida)
        Dim lenums = bd.enumeraciones.Where(Function(x) x.Codigo.Contains("FAMDGS")).ToList
        For Each enume In lenums
            ' Entries whose ValorNumerico2 is zero are skipped, so they produce no rows.
            If enume.ValorNumerico2 Then
                Dim lrams As New List(Of Integer)
                ' A branch belongs to this entry when its linked enumeration has the same
                ' ValorNumerico2.
                lrams = bd.ramos.Where(Function(x) x.enumeraciones1.ValorNumerico2 = enume.ValorNumerico2).Select(Function(x) x.idRamo).ToList
                ' If no branch matches, the list is empty and the aggregate covers every record in
                ' lrs (see the fallback in ObtieneDatosEstRamosDGS).
                Dim ramoCalculado = ObtieneDatosEstRamosDGS(lrams)
                ' Each entry adds a traditional-sales row and then a new-production row, always in
                ' that order. The arguments map as follows: ValorNumerico2 is the branch code,
                ' ValorAlfabetico4 the tramo code, ValorAlfabetico3 the list number and
                ' ValorNumerico3 the group code. CInt throws on a text value that is not numeric.
                resultado.Add(obtenerRamoVT(ramoCalculado, CInt(enume.ValorNumerico2), CInt(enume.ValorAlfabetico4), CInt(enume.ValorAlfabetico3), CInt(enume.ValorNumerico3)))
                resultado.Add(obtenerRamoNP(ramoCalculado, CInt(enume.ValorNumerico2), CInt(enume.ValorAlfabetico4), CInt(enume.ValorAlfabetico3), CInt(enume.ValorNumerico3)))
            End If
        Next
        Return resultado

    End Function

    Private Function ObtieneDatosEstRamosDGS(ByVal lramos As List(Of Integer)) As DatosEstRamoDGS
        'obtiene todos los valores para el ramos proporcionados
        Try
            Dim ramo As New DatosEstRamoDGS
            ' Keeps only the records whose idRamo is in the list. An empty list means all records
            ' are used, not none.
            Dim lrams = If(lramos.Count > 0, lrs.Where(Function(x) lramos.Any(Function(z) z = x.idRamo)).ToList, lrs)
            ' Only records whose idTipo is one of the three type ids idTRE, idTRES or idTREX count
            ' as new production.
            Dim lrsH = lrams.Where(Function(x) x.idTipo = idTRE Or x.idTipo = idTRES Or x.idTipo = idTREX).ToList

            With ramo
                'Ventas Tradicional
                .PrimasDevengadasTotal = Math.Round(lrams.Sum(Function(x) x.PrimaNeta.Value), 2, MidpointRounding.AwayFromZero)
                ' Records whose tax id fails EsCIFValido count as PF; records that pass count as
                ' PJ (next line). Every sum is rounded to two decimals, with halves rounded away
                ' from zero.
                .PrimasDevengadasPF = Math.Round(lrams.Where(Function(x) x.CIFTomador.EsCIFValido = False).Sum(Function(x) x.PrimaNeta.Value), 2, MidpointRounding.AwayFromZero)
                .PrimasDevengadasPJ = Math.Round(lrams.Where(Function(x) x.CIFTomador.EsCIFValido = True).Sum(Function(x) x.PrimaNeta.Value), 2, MidpointRounding.AwayFromZero)

                ' Share of the overall premium total, for example 250 * 100 / (600 + 400) = 25.00.
                .PorcentajePrimasTotal = Math.Round(.PrimasDevengadasTotal * 100 / (PrimaTotalPF + PrimaTotalPJ), 2, MidpointRounding.AwayFromZero)
                ' Compared only with the PF total, for example 150 * 100 / 600 = 25.00.
                .PorcentajePrimasPF = Math.Round(.PrimasDevengadasPF * 100 / PrimaTotalPF, 2, MidpointRounding.AwayFromZero)
                .PorcentajePrimasPJ = Math.Round(.PrimasDevengadasPJ * 100 / PrimaTotalPJ, 2, MidpointRounding.AwayFromZero)

                .ComisionesDevengadasTotal = Math.Round(lrams.Sum(Function(x) x.TotalComision.Value), 2, MidpointRounding.AwayFromZero)
                .ComisionesDevengadasPF = Math.Round(lrams.Where(Function(x) x.CIFTomador.EsCIFValido = False).Sum(Function(x) x.TotalComision.Value), 2, MidpointRounding.AwayFromZero)
                .ComisionesDevengadasPJ = Math.Round(lrams.Where(Function(x) x.CIFTomador.EsCIFValido = True).Sum(Function(x) x.TotalComision.Value), 2, MidpointRounding.AwayFromZero)


                ' Professional fees are always reported as zero.
                .HonorariosProfesionalesTotal = 0

                'Ventas Nueva Produccion
                .PrimasDevengadasNuevaProduccion = Math.Round(lrsH.Sum(Function(x) x.PrimaNeta.Value), 2, MidpointRounding.AwayFromZero)
                .PrimasDevengadasNuevaProduccionPF = Math.Round(lrsH.Where(Function(x) x.CIFTomador.EsCIFValido = False).Sum(Function(x) x.PrimaNeta.Value), 2, MidpointRounding.AwayFromZero)
                .PrimasDevengadasNuevaProduccionPJ = Math.Round(lrsH.Where(Function(x) x.CIFTomador.EsCIFValido = True).Sum(Function(x) x.PrimaNeta.Value), 2, MidpointRounding.AwayFromZero)

                ' Same calculation as the traditional percentages, but against the new-production
                ' totals.
                .PorcentajePrimasNuevaProduccion = Math.Round(.PrimasDevengadasNuevaProduccion * 100 / (PrimaTotalNPPF + PrimaTotalNPPJ), 2, MidpointRounding.AwayFromZero)
                .PorcentajePrimasNuevaProduccionPF = Math.Round(.PrimasDevengadasNuevaProduccionPF * 100 / PrimaTotalNPPF, 2, MidpointRounding.AwayFromZero)
                .PorcentajePrimasNuevaProduccionPJ = Math.Round(.PrimasDevengadasNuevaProduccionPJ * 100 / PrimaTotalNPPJ, 2, MidpointRounding.AwayFromZero)

                .ComisionesDevengadasNuevaProduccion = Math.Round(lrsH.Sum(Function(x) x.TotalComision.Value), 2, MidpointRounding.AwayFromZero)
                .ComisionesDevengadasNuevaProduccionPF = Math.Round(lrsH.Where(Function(x) x.CIFTomador.EsCIFValido = False).Sum(Function(x) x.TotalComision.Value), 2, MidpointRounding.AwayFromZero)
                .ComisionesDevengadasNuevaProduccionPJ = Math.Round(lrsH.Where(Function(x) x.CIFTomador.EsCIFValido = True).Sum(Function(x) x.TotalComision.Value), 2, MidpointRounding.AwayFromZero)


                .HonorariosProfesionalesNuevaProduccion = 0
            End With
            Return ramo
        Catch ex As Exception
            ' Rewraps the error with the same message and keeps the original as the inner
            ' exception.
            Throw New Exception(ex.Message, ex)
        End Try

    End Function


    ''' <summary>
    ''' Delegates to rellenarRamoVT. The empty object created first is discarded.
    ''' </summary>
    Private Function obtenerRamoVT(ByVal ramoCalculado As DatosEstRamoDGS, ByVal codRamo As Integer, ByVal codigoDTRamo As Integer, ByVal numListaRamos As Integer, ByVal codigoVida As Integer) As DatosRamoNoVida
        Dim resultado As New DatosRamoNoVida

        resultado = rellenarRamoVT(ramoCalculado, codRamo, codigoDTRamo, numListaRamos, codigoVida)

        Return resultado

    End Function

    Private Function obtenerRamoNP(ByVal ramoCalculado As DatosEstRamoDGS, ByVal codRamo As Integer, ByVal codigoDTRamo As Integer, ByVal numListaRamos As Integer, ByVal codigoVida As Integer) As DatosRamoNoVida
        Dim resultado As New DatosRamoNoVida

        resultado = rellenarRamoNP(ramoCalculado, codRamo, codigoDTRamo, numListaRamos, codigoVida)

        Return resultado

    End Function
    Private Function rellenarRamoVT(ByVal ramo As DatosEstRamoDGS, ByVal codigoRamo As Integer, ByVal codigoDTRamo As Integer, numListaRamos As Integer, ByVal codigoVida As Integer) As DatosRamoNoVida

        Dim resultado As New DatosRamoNoVida

        ' Distribution code 1 marks the traditional-sales row.
        resultado.CodigoDistriRamo = 1
        resultado.CodigoGrupoRamo = codigoVida
        resultado.CodigoRamo = codigoRamo
        resultado.CodigoTramo = codigoDTRamo
        resultado.NumListTramo = numListaRamos
        resultado.PrimasDevengadasPF = ramo.PrimasDevengadasPF
        resultado.PrimasDevengadasPJ = ramo.PrimasDevengadasPJ
        resultado.PorcentajeDevengadasPF = ramo.PorcentajePrimasPF
        resultado.PorcentajeDevengadasPJ = ramo.PorcentajePrimasPJ
        resultado.PrimasInversion = 0
        ' Adds the PF and PJ commissions after each was rounded separately, so this can differ
        ' from the rounded total. For example, 0.004 and 0.004 each round to 0.00, giving 0.00,
        ' while their total 0.008 rounds to 0.01.
        resultado.Comisiones = ramo.ComisionesDevengadasPF + ramo.ComisionesDevengadasPJ
        resultado.HonorariosPF = 0
        resultado.HonorariosPJ = 0

        Return resultado
    End Function

    Private Function rellenarRamoNP(ByVal ramo As DatosEstRamoDGS, ByVal codigoRamo As Integer, ByVal codigoDTRamo As Integer, numListaRamos As Integer, ByVal codigoVida As Integer) As DatosRamoNoVida

        Dim resultado As New DatosRamoNoVida
        ' Distribution code 2 marks the new-production row. It is filled from the new-production
        ' sums only.
        resultado.CodigoDistriRamo = 2
        resultado.CodigoGrupoRamo = codigoVida
        resultado.CodigoRamo = codigoRamo
        resultado.CodigoTramo = codigoDTRamo
        resultado.NumListTramo = numListaRamos
        resultado.PrimasDevengadasPF = ramo.PrimasDevengadasNuevaProduccionPF
        resultado.PrimasDevengadasPJ = ramo.PrimasDevengadasNuevaProduccionPJ
        resultado.PorcentajeDevengadasPF = ramo.PorcentajePrimasNuevaProduccionPF
        resultado.PorcentajeDevengadasPJ = ramo.PorcentajePrimasNuevaProduccionPJ
        resultado.PrimasInversion = 0
        resultado.Comisiones = ramo.ComisionesDevengadasNuevaProduccionPF + ramo.ComisionesDevengadasNuevaProduccionPJ
        resultado.HonorariosPF = 0
        resultado.HonorariosPJ = 0

        Return resultado

    End Function
#End Region

    Public Function listadoCompanias(ByVal tipoListado As String) As List(Of DatosEstDGS)
        Dim resultado As New List(Of DatosEstDGS)
        Dim todoCompañias As DatosEstDGS
        Dim resultadoLista As New List(Of DatosEstDGS)
        ' The first call, with an empty code, id 0 and Nothing, returns an aggregate whose idsCias
        ' lists the companies to iterate.
        todoCompañias = ObtieneDatosEstDGS("", 0, Nothing)
        For Each idCia In todoCompañias.idsCias
            ' Makes one further ObtieneDatosEstDGS call per company id.
            resultadoLista.Add(ObtieneDatosEstDGS("", idCia, Nothing))
        Next
        ' Sorts the rows alphabetically by company name before they are returned.
        resultadoLista = resultadoLista.OrderBy(Function(x) x.Compañia).ToList
        ' "VT" and "NP" both return the same sorted list. Any other value returns an empty list.
        Select Case tipoListado
            Case "VT"
                resultado = resultadoLista.ToList
            Case "NP"
                resultado = resultadoLista.ToList
        End Select
        Return resultado
    End Function

End Class
