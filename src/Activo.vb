' Builds the asset record for a period. It stamps the parsed period and the key, then sets all
' nineteen asset values to zero without reading bd.
Imports Microsoft.VisualBasic
Imports System

Public Class Activo


    Public Shared Function rellenarDatos(ByVal bd As bdGestionSeltefen.gestionseltefenEntities, ByVal trimestre As String, ByVal codigoXML As String) As DEC_ANUAL_DE_CORREDORESD_MOD33_ACTIVO

        Dim registro As New DEC_ANUAL_DE_CORREDORESD_MOD33_ACTIVO
        Try
            ' The period string is parsed with the current culture. If it does not parse, the
            ' exception is passed on to the caller.
            registro.TRIMESTRE = CDate(trimestre)
            registro.CLAVE = codigoXML
            registro.NVALACT01 = 0
            registro.NVALACT02 = 0
            registro.NVALACT03 = 0
            registro.NVALACT04 = 0
            registro.NVALACT05 = 0
            registro.NVALACT06 = 0
            registro.NVALACT07 = 0
            registro.NVALACT08 = 0
            registro.NVALACT09 = 0
            registro.NVALACT10 = 0
            registro.NVALACT11 = 0
            registro.NVALACT12 = 0
            registro.NVALACT13 = 0
            registro.NVALACT14 = 0
            registro.NVALACT15 = 0
            registro.NVALACT16 = 0
            registro.NVALACT17 = 0
            registro.NVALACT18 = 0
            registro.NVALACT19 = 0

        Catch ex As Exception
            ' Throw with no argument passes the same exception on with its original stack trace,
            ' so the caller sees the parsing error exactly as it was raised.
            Throw
        End Try

        Return registro
    End Function

End Class
