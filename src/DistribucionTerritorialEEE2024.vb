''' <summary>
''' Builds the 2024-model EEE territorial record as a fixed entry: distribution code 2, country code
''' "00", and every premium, ratio, commission and fee field 0. It is tagged with the supplied
''' period and key, and the database context is not read.
''' </summary>
Public Class DistribucionTerritorialEEE2024

    Public Shared Function rellenarDatos(bd As bdGestionSeltefen.gestionseltefenEntities, trimestre As String, codigoXML As String) As DEC_ANUAL_DE_CORREDORESD_MOD24_DISTRIBUCION_TERRITORIAL_EEE

        Dim doDistriTerritorialEEE As New DEC_ANUAL_DE_CORREDORESD_MOD24_DISTRIBUCION_TERRITORIAL_EEE

        Try
            doDistriTerritorialEEE.TRIMESTRE = trimestre
            doDistriTerritorialEEE.CLAVE = codigoXML
            ' The same distribution code and zeros are emitted on every call, whatever data the
            ' database holds.
            doDistriTerritorialEEE.NCODDISTRIBUCION = 2
            doDistriTerritorialEEE.NCODPAIS = "00"
            doDistriTerritorialEEE.NVALPRIMAS_PF = 0
            doDistriTerritorialEEE.NVALPRIMAS_PJ = 0
            doDistriTerritorialEEE.NRATVIDA_PF = 0
            doDistriTerritorialEEE.NRATVIDA_PJ = 0
            doDistriTerritorialEEE.NRATNOVIDA_PF = 0
            doDistriTerritorialEEE.NRATNOVIDA_PJ = 0
            doDistriTerritorialEEE.NVALCOMISION = 0
            doDistriTerritorialEEE.NVALHONORARIOS_PF = 0
            doDistriTerritorialEEE.NVALHONORARIOS_PJ = 0
        Catch ex As Exception

        End Try

        Return doDistriTerritorialEEE
    End Function
End Class
