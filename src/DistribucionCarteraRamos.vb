''' <summary>
''' Maps one DatosRamoNoVida branch entry onto a portfolio-distribution record field for field,
''' tagged with the caller's period and declaration key. The database context is accepted but never
''' read.
''' </summary>
Public Class DistribucionCarteraRamos

    Public Shared Function rellenarDatos(bd As bdGestionSeltefen.gestionseltefenEntities, trimestre As String, codigoXML As String, ramo As DatosRamoNoVida) As DEC_ANUAL_DE_CORREDORESD_MOD22_23_DISTRIBUCION_CARTERA_RAMOS

        Dim doDistriRamos As New DEC_ANUAL_DE_CORREDORESD_MOD22_23_DISTRIBUCION_CARTERA_RAMOS

        ' If ramo is Nothing, the first property read throws, and the swallowed exception leaves
        ' only TRIMESTRE and CLAVE set on the returned record.
        Try

            doDistriRamos.TRIMESTRE = trimestre
            doDistriRamos.CLAVE = codigoXML
            doDistriRamos.NCODDISTRIB = ramo.CodigoDistriRamo
            doDistriRamos.NCODGRAMO = ramo.CodigoGrupoRamo
            doDistriRamos.NCODRAMO = ramo.CodigoRamo
            doDistriRamos.NCODDTRAMO = ramo.CodigoTramo
            doDistriRamos.NLISTARAMOS = ramo.NumListTramo
            ' Premiums, their percentages and fees keep the PF/PJ split exactly as the source
            ' object carries it; no totals or ratios are computed here.
            doDistriRamos.NVALPRIMAS_PF = ramo.PrimasDevengadasPF
            doDistriRamos.NVALPRIMAS_PJ = ramo.PrimasDevengadasPJ
            doDistriRamos.NRATPRIMAS_PF = ramo.PorcentajeDevengadasPF
            doDistriRamos.NRATPRIMAS_PJ = ramo.PorcentajeDevengadasPJ
            doDistriRamos.NVALPRIMAS_INV_FS = ramo.PrimasInversion
            doDistriRamos.NVALCOMISIONES = ramo.Comisiones
            doDistriRamos.NVALHONORARIOS_PF = ramo.HonorariosPF
            doDistriRamos.NVALHONORARIOS_PJ = ramo.HonorariosPJ
        Catch ex As Exception

        End Try

        Return doDistriRamos
    End Function
End Class
