' Produces the 2025-model third-country territorial record with the fixed country code "134" and
' fixed values in the _PJ premium and ratio fields, plus the caller's period and key. Nothing is
' read from the database.
Imports System.Security.Cryptography.Xml
Imports System.Security.Cryptography
Imports System.Security.Cryptography.X509Certificates
Imports System.Security.Cryptography.Pkcs
Public Class DistribucionTerritorial3P2025

    Public Shared Function rellenarDatos(bd As bdGestionSeltefen.gestionseltefenEntities, trimestre As String, codigoXML As String) As DEC_ANUAL_DE_CORREDORESD_MOD25_DISTRIBUCION_TERRITORIAL_3P
        Dim doDistri_3P As New DEC_ANUAL_DE_CORREDORESD_MOD25_DISTRIBUCION_TERRITORIAL_3P

        Try
            doDistri_3P.TRIMESTRE = trimestre
            doDistri_3P.CLAVE = codigoXML
            ' Only the PJ-suffixed fields are assigned; the PF fields, commission and fees keep
            ' the record type's defaults.
            doDistri_3P.NCODPAIS = "134"
            doDistri_3P.NVALPRIMAS_PJ = 33
            doDistri_3P.NRATVIDA_PJ = 54
            doDistri_3P.NRATNOVIDA_PJ = 34
        Catch ex As Exception

        End Try

        Return doDistri_3P
    End Function

End Class
