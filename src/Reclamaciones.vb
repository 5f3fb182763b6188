''' <summary>
''' Returns the claims-data record with the service description set to 0, the defender flag false
''' and an empty defender description, plus the supplied period and key. The database context is not
''' used.
''' </summary>
Public Class Reclamaciones

    Public Shared Function rellenarDatos(bd As bdGestionSeltefen.gestionseltefenEntities, trimestre As String, codigoXML As String) As DEC_ANUAL_DE_CORREDORESD_MOD12_DATOS_RECLAMACIONES

        Dim doRCRecla As New DEC_ANUAL_DE_CORREDORESD_MOD12_DATOS_RECLAMACIONES

        Try

            doRCRecla.TRIMESTRE = trimestre
            doRCRecla.CLAVE = codigoXML
            doRCRecla.SDESSERVATENCL = 0
            doRCRecla.BLNDEFENSOR = False
            doRCRecla.SDESDEFENSOR = ""
        Catch ex As Exception

        End Try

        Return doRCRecla
    End Function
End Class
