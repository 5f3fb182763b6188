Imports Microsoft.VisualBasic
Imports System

Public Class DiasResolReclamaciones


    ''' <summary>
    ''' Every day count in this record is reported as zero. The context is not read, and only
    ''' TRIMESTRE and CLAVE vary.
    ''' </summary>
    Public Shared Function rellenarDatos(ByVal bd As bdGestionSeltefen.gestionseltefenEntities, ByVal trimestre As String, ByVal codigoXML As String) As DEC_ANUAL_DE_CORREDORESD_MOD12_DIAS_RESOL_RECLAMACIONES

        Dim registro As New DEC_ANUAL_DE_CORREDORESD_MOD12_DIAS_RESOL_RECLAMACIONES

        Try


            ' A period string that does not parse raises an error to the caller.
            registro.TRIMESTRE = CDate(trimestre)

            registro.CLAVE = codigoXML
            '01 RECLAMACIONES DE PERSONAS FÍSICAS Y REPRESENTACIÓN DE COLECTIVOS * Numérico M Numérico NRAT_MOD12_DIASRESOLRECL_PF
            registro.NVALSAC_DIA = 0


            '02 RECLAMACIONES DE PERSONAS JURÍDICAS * Numérico M Numérico NRAT_MOD12_DIASRESOLRECL_PJ
            registro.NVALDEFSAC_DIA = 0


            '03 DEFENSOR DEL CLIENTE Numérico M Numérico NRAT_MOD12_DIASRESOLDEFENSOR
            registro.NVALDEFDEF_DIA = 0

        Catch ex As Exception
            Throw

        End Try



        Return registro


    End Function

End Class
