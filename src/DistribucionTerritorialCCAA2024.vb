''' <summary>
''' Maps one DatosEstDGS region entry onto the 2024-model regional territorial record. The region
''' code, premiums and the VIDAR and NOVIDA ratios come from the entry, while the VIDAA ratios,
''' commission and fees are written as zero. The period and declaration key are copied from the
''' caller, and the database context is not read.
''' </summary>
Public Class DistribucionTerritorialCCAA2024

    Public Shared Function rellenarDatos(bd As bdGestionSeltefen.gestionseltefenEntities, trimestre As String, codigoXML As String, comunidad As DatosEstDGS) As DEC_ANUAL_DE_CORREDORESD_MOD24_DISTRIBUCION_TERRITORIAL_CCAA

        Dim doDistriTerritorialCCAA As New DEC_ANUAL_DE_CORREDORESD_MOD24_DISTRIBUCION_TERRITORIAL_CCAA


        ' If comunidad is Nothing, reading CodigoDGS throws, and the empty Catch returns a record
        ' holding only TRIMESTRE and CLAVE.
        Try

            doDistriTerritorialCCAA.TRIMESTRE = trimestre
            doDistriTerritorialCCAA.CLAVE = codigoXML
            doDistriTerritorialCCAA.NCODCCAA = comunidad.CodigoDGS
            doDistriTerritorialCCAA.NVALPRIMAS_PF = comunidad.PrimasDevengadasPF
            doDistriTerritorialCCAA.NVALPRIMAS_PJ = comunidad.PrimasDevengadasPJ
            doDistriTerritorialCCAA.NRATVIDAR_PF = comunidad.PorcentajeVidaPF
            doDistriTerritorialCCAA.NRATVIDAR_PJ = comunidad.PorcentajeVidaPJ
            ' No source field feeds the VIDAA ratios, so they are 0 for every region.
            doDistriTerritorialCCAA.NRATVIDAA_PF = 0
            doDistriTerritorialCCAA.NRATVIDAA_PJ = 0
            doDistriTerritorialCCAA.NRATNOVIDA_PF = comunidad.PorcentajeNoVidaPF
            doDistriTerritorialCCAA.NRATNOVIDA_PJ = comunidad.PorcentajeNoVidaPJ
            doDistriTerritorialCCAA.NVALCOMISION = 0
            doDistriTerritorialCCAA.NVALHONORARIOS_PF = 0
            doDistriTerritorialCCAA.NVALHONORARIOS_PJ = 0
        Catch ex As Exception

        End Try

        Return doDistriTerritorialCCAA
    End Function
End Class
