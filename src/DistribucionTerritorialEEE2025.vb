''' <summary>
''' Produces a 2025-model EEE territorial record with distribution code 2, country code "15" and the
''' value 10 in the PJ premium and ratio fields, alongside the caller's period and key.
''' </summary>
Public Class DistribucionTerritorialEEE2025

    Public Shared Function rellenarDatos(bd As bdGestionSeltefen.gestionseltefenEntities, trimestre As String, codigoXML As String) As DEC_ANUAL_DE_CORREDORESD_MOD25_DISTRIBUCION_TERRITORIAL_EEE
        Dim doDistriTerritorialEEE As New DEC_ANUAL_DE_CORREDORESD_MOD25_DISTRIBUCION_TERRITORIAL_EEE

        Try
            doDistriTerritorialEEE.TRIMESTRE = trimestre
            doDistriTerritorialEEE.CLAVE = codigoXML
            doDistriTerritorialEEE.NCODDISTRIBUCION = 2
            doDistriTerritorialEEE.NCODPAIS = "15"
            ' The PF fields, commission and fees are left unassigned, so they hold the record
            ' type's defaults.
            doDistriTerritorialEEE.NVALPRIMAS_PJ = 10
            doDistriTerritorialEEE.NRATVIDA_PJ = 10
            doDistriTerritorialEEE.NRATNOVIDA_PJ = 10
        Catch ex As Exception

        End Try

        Return doDistriTerritorialEEE
    End Function
End Class
