''' <summary>
''' Builds the 2024-model third-country territorial record as a fixed all-zero entry: country code
''' "000", and every premium, ratio, commission and fee field set to 0, stamped with the caller's
''' period and key.
''' </summary>
Public Class DistribucionTerritorial3P2024

    Public Shared Function rellenarDatos(bd As bdGestionSeltefen.gestionseltefenEntities, trimestre As String, codigoXML As String) As DEC_ANUAL_DE_CORREDORESD_MOD24_DISTRIBUCION_TERRITORIAL_3P

        Dim doTerritorial_3P As New DEC_ANUAL_DE_CORREDORESD_MOD24_DISTRIBUCION_TERRITORIAL_3P

        Try
            doTerritorial_3P.TRIMESTRE = trimestre
            doTerritorial_3P.CLAVE = codigoXML
            ' The country code is a string, so its leading zeros are kept literally. None of the
            ' numeric fields below depends on database contents.
            doTerritorial_3P.NCODPAIS = "000"
            doTerritorial_3P.NVALPRIMAS_PF = 0
            doTerritorial_3P.NVALPRIMAS_PJ = 0
            doTerritorial_3P.NRATVIDA_PF = 0
            doTerritorial_3P.NRATVIDA_PJ = 0
            doTerritorial_3P.NRATNOVIDA_PF = 0
            doTerritorial_3P.NRATNOVIDA_PJ = 0
            doTerritorial_3P.NVALCOMISION = 0
            doTerritorial_3P.NVALHONORARIOS_PF = 0
            doTerritorial_3P.NVALHONORARIOS_PJ = 0
        Catch ex As Exception

        End Try

        Return doTerritorial_3P
    End Function
End Class
