''' <summary>
''' Returns a claims-count record with the year, the type and all three count fields set to 0,
''' carrying only the caller's period and key. No data is read from the database context.
''' </summary>
Public Class NumReclamaciones

    Public Shared Function rellenarDatos(bd As bdGestionSeltefen.gestionseltefenEntities, trimestre As String, codigoXML As String) As DEC_ANUAL_DE_CORREDORESD_MOD12_NUM_RECLAMACIONES

        Dim doNumRecla As New DEC_ANUAL_DE_CORREDORESD_MOD12_NUM_RECLAMACIONES

        Try

            doNumRecla.TRIMESTRE = trimestre
            doNumRecla.CLAVE = codigoXML
            doNumRecla.NCODANO = 0
            doNumRecla.NCODTIPO = 0
            doNumRecla.NVALSAC = 0
            doNumRecla.NVALDEFSAC = 0
            doNumRecla.NVALDEFDEF = 0
        Catch ex As Exception

        End Try

        Return doNumRecla
    End Function
End Class
