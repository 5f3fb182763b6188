' Builds and returns one new record with the given quarter and key, setting every other field to a
' fixed literal; the bd context parameter is never read.
Imports bdGestionSeltefen

Public Class VolTotalXEntidadReaseguradora

    Public Shared Function rellenarDatos(bd As gestionseltefenEntities, trimestre As String, codigoXML As String) As DEC_ANUAL_DE_CORREDORESD_MOD212_VOL_TOTAL_X_ENTIDAD_REASEGURADORA
        Dim volTot212 As DEC_ANUAL_DE_CORREDORESD_MOD212_VOL_TOTAL_X_ENTIDAD_REASEGURADORA = New DEC_ANUAL_DE_CORREDORESD_MOD212_VOL_TOTAL_X_ENTIDAD_REASEGURADORA
        Try
            volTot212.TRIMESTRE = trimestre
            volTot212.CLAVE = codigoXML
            volTot212.SCLAVEENT = "aaaaa"
            volTot212.STIPOACT = 3
            volTot212.SDESDENOMINACION = "aaaa"
            volTot212.NVALPRIMASVT = 6
            volTot212.NVALPRIMASNP = 2
            volTot212.NVALPOLIZASVT = 1
            volTot212.NVALPOLIZASNP = 5
            volTot212.NVALPOLIZASNC = 2
        Catch ex As Exception

        End Try
        ' The record is returned even if an assignment throws, keeping whichever fields were set
        ' before the exception.
        Return volTot212
    End Function
End Class
