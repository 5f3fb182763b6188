''' <summary>
''' Produces a reinsurance-distribution record whose figures are all fixed literals. Only the period
''' and declaration key come from the caller, and the database context is not read.
''' </summary>
Public Class DistribucionReaseguro

    Public Shared Function rellenarDatos(bd As bdGestionSeltefen.gestionseltefenEntities, trimestre As String, codigoXML As String) As DEC_ANUAL_DE_CORREDORESD_MOD212_DISTRIBUCION_REASEGURO

        Dim doDistriReaseg As New DEC_ANUAL_DE_CORREDORESD_MOD212_DISTRIBUCION_REASEGURO

        Try

            doDistriReaseg.TRIMESTRE = trimestre
            doDistriReaseg.CLAVE = codigoXML
            ' These constants are written unchanged on every call, so the reported values can only
            ' be changed by editing them here.
            doDistriReaseg.NCODREASEGURO = 2
            doDistriReaseg.NCODNUMENTIDADES = 4
            doDistriReaseg.NVALPRIMAS = 12
            doDistriReaseg.NRATVIDAR = 123
            doDistriReaseg.NRATVIDAA = 213
            doDistriReaseg.NRATNOVIDA = 12
            doDistriReaseg.NVALREDPROPIA = 12
            doDistriReaseg.NVALREDAUXILIARES = 12
            doDistriReaseg.NVALREDOTROS = 12
        Catch ex As Exception

        End Try

        Return doDistriReaseg
    End Function
End Class
