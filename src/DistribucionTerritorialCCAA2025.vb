''' <summary>
''' Returns a 2025-model regional territorial record that puts the fixed value 10 in the region
''' code, the PJ premiums and the three PJ ratio fields, alongside the caller's period and key.
''' Nothing is read from the database.
''' </summary>
Public Class DistribucionTerritorialCCAA2025

    Public Shared Function rellenarDatos(bd As bdGestionSeltefen.gestionseltefenEntities, trimestre As String, codigoXML As String) As DEC_ANUAL_DE_CORREDORESD_MOD25_DISTRIBUCION_TERRITORIAL_CCAA

        Dim doDistribucionTerritorialCCAA As New DEC_ANUAL_DE_CORREDORESD_MOD25_DISTRIBUCION_TERRITORIAL_CCAA

        Try
            doDistribucionTerritorialCCAA.TRIMESTRE = trimestre
            doDistribucionTerritorialCCAA.CLAVE = codigoXML
            ' The PF fields, commission and fees are not assigned and keep the record type's
            ' defaults.
            doDistribucionTerritorialCCAA.NCODCCAA = 10
            doDistribucionTerritorialCCAA.NVALPRIMAS_PJ = 10
            doDistribucionTerritorialCCAA.NRATVIDAR_PJ = 10
            doDistribucionTerritorialCCAA.NRATVIDAA_PJ = 10
            doDistribucionTerritorialCCAA.NRATNOVIDA_PJ = 10
        Catch ex As Exception

        End Try

        Return doDistribucionTerritorialCCAA
    End Function
End Class
