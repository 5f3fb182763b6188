''' <summary>
''' Returns a pension-fund record with an empty entity key, zero contributions and fees for both PI
''' and PC, and no contract dates, tagged with the supplied period and key. No database data is
''' read.
''' </summary>
Public Class FondoPlanesPensiones

    Public Shared Function rellenarDatos(bd As bdGestionSeltefen.gestionseltefenEntities, trimestre As String, codigoXML As String) As DEC_ANUAL_DE_CORREDORESD_MOD26_FONDOS_PLANES_PENSIONES

        Dim doFondoPlanPens As New DEC_ANUAL_DE_CORREDORESD_MOD26_FONDOS_PLANES_PENSIONES

        Try

            doFondoPlanPens.TRIMESTRE = trimestre
            doFondoPlanPens.CLAVE = codigoXML
            doFondoPlanPens.SCLAVEENT = ""
            doFondoPlanPens.SDESDENOMINACION = 0
            doFondoPlanPens.NVALAPORTACION_PI = 0
            doFondoPlanPens.NVALAPORTACION_PC = 0
            doFondoPlanPens.NVALHONORARIOS_PI = 0
            doFondoPlanPens.NVALHONORARIOS_PC = 0
            ' Assigning Nothing gives null if these properties are nullable dates; otherwise it
            ' gives the Date type's default value.
            doFondoPlanPens.FECHA_INICIO_CONTRATO = Nothing
            doFondoPlanPens.FECHA_FIN_CONTRATO = Nothing

        Catch ex As Exception

        End Try

        Return doFondoPlanPens
    End Function
End Class
