''' <summary>
''' Converts one enumerations row into a collective-policy record: the entity name comes from
''' ValorAlfabetico1, and the policy count, total insured and average insured per policy come from
''' ValorNumerico1 to 3.
''' </summary>
Public Class PolizasColectivas

    Public Shared Function rellenarDatos(polizaColectiva As bdGestionSeltefen.enumeraciones, trimestre As String, codigoXML As String) As DEC_ANUAL_DE_CORREDORESD_MOD211_POLIZAS_COLECTIVAS

        Dim doPolizaColec As New DEC_ANUAL_DE_CORREDORESD_MOD211_POLIZAS_COLECTIVAS

        Try

            doPolizaColec.TRIMESTRE = trimestre
            doPolizaColec.CLAVE = codigoXML
            doPolizaColec.SDESENTIDAD = polizaColectiva.ValorAlfabetico1
            doPolizaColec.NVALPOLIZASCOLEC = polizaColectiva.ValorNumerico1
            doPolizaColec.NVALNTOTASEGURADOS = polizaColectiva.ValorNumerico2
            ' The average is copied as stored, not derived from the two counts above, so it need
            ' not equal NVALNTOTASEGURADOS divided by NVALPOLIZASCOLEC.
            doPolizaColec.NVALMEDIAASEPOLIZAS = polizaColectiva.ValorNumerico3
        Catch ex As Exception

        End Try

        Return doPolizaColec
    End Function
End Class
