''' <summary>
''' Builds the liabilities record with the caller's period and key and each of the thirty-seven
''' NVALPAS fields set to 0. The database context is passed in but nothing is queried.
''' </summary>
Public Class Pasivo

    Public Shared Function rellenarDatos(bd As bdGestionSeltefen.gestionseltefenEntities, trimestre As String, codigoXML As String) As DEC_ANUAL_DE_CORREDORESD_MOD33_PASIVO

        Dim doPasivo As New DEC_ANUAL_DE_CORREDORESD_MOD33_PASIVO

        ' If a property setter throws, the empty Catch returns the record with only the
        ' assignments made before that point.
        Try

            doPasivo.TRIMESTRE = trimestre
            doPasivo.CLAVE = codigoXML
            ' The fields run from NVALPAS01 to NVALPAS37 in order with no gaps. Each is a literal
            ' zero, so the reported figures do not depend on any stored balance.
            doPasivo.NVALPAS01 = 0
            doPasivo.NVALPAS02 = 0
            doPasivo.NVALPAS03 = 0
            doPasivo.NVALPAS04 = 0
            doPasivo.NVALPAS05 = 0
            doPasivo.NVALPAS06 = 0
            doPasivo.NVALPAS07 = 0
            doPasivo.NVALPAS08 = 0
            doPasivo.NVALPAS09 = 0
            doPasivo.NVALPAS10 = 0
            doPasivo.NVALPAS11 = 0
            doPasivo.NVALPAS12 = 0
            doPasivo.NVALPAS13 = 0
            doPasivo.NVALPAS14 = 0
            doPasivo.NVALPAS15 = 0
            doPasivo.NVALPAS16 = 0
            doPasivo.NVALPAS17 = 0
            doPasivo.NVALPAS18 = 0
            doPasivo.NVALPAS19 = 0
            doPasivo.NVALPAS20 = 0
            doPasivo.NVALPAS21 = 0
            doPasivo.NVALPAS22 = 0
            doPasivo.NVALPAS23 = 0
            doPasivo.NVALPAS24 = 0
            doPasivo.NVALPAS25 = 0
            doPasivo.NVALPAS26 = 0
            doPasivo.NVALPAS27 = 0
            doPasivo.NVALPAS28 = 0
            doPasivo.NVALPAS29 = 0
            doPasivo.NVALPAS30 = 0
            doPasivo.NVALPAS31 = 0
            doPasivo.NVALPAS32 = 0
            doPasivo.NVALPAS33 = 0
            doPasivo.NVALPAS34 = 0
            doPasivo.NVALPAS35 = 0
            doPasivo.NVALPAS36 = 0
            doPasivo.NVALPAS37 = 0
        Catch ex As Exception

        End Try

        Return doPasivo
    End Function
End Class
