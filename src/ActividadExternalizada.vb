' Builds the outsourced-activity record for a period from the enumeration row whose Codigo is
' DECCORREDORES.MODELO1.2. It copies that row's text, number and date values into the record next
' to fixed codes.
Imports Microsoft.VisualBasic
Imports System

Public Class ActividadExternalizada


    Public Shared Function rellenarDatos(ByVal bd As bdGestionSeltefen.gestionseltefenEntities, ByVal trimestre As String, ByVal codigoXML As String) As DEC_ANUAL_DE_CORREDORESD_MOD12_ACTIVIDAD_EXTERNALIZADA


        Dim registro As New DEC_ANUAL_DE_CORREDORESD_MOD12_ACTIVIDAD_EXTERNALIZADA
        ' When no row matches, cabecera is Nothing, so the first read of it fails. The empty Catch
        ' then returns the record with only TRIMESTRE, CLAVE and the fixed codes set.
        Dim cabecera = bd.enumeraciones.FirstOrDefault(Function(x) x.Codigo = "DECCORREDORES.MODELO1.2")
        Try

            registro.TRIMESTRE = CDate(trimestre)
            registro.CLAVE = codigoXML

            registro.NCODACTEXT = 5
            registro.NVALPREST_PF = True
            registro.NVALPREST_PJ = False
            registro.SDESPRESTADOR = cabecera.ValorAlfabetico1
            registro.NVALAFECTO_H = cabecera.ValorNumerico1
            registro.NVALAFECTO_M = cabecera.ValorNumerico2
            registro.DRCFECINI = cabecera.Fecha1
            ' CDate(Nothing) yields the default Date value, so the end date always holds that
            ' value.
            registro.DRCFECFIN = CDate(Nothing)
            registro.SDESRESMED = cabecera.ValorAlfabetico2

        Catch ex As Exception

        End Try


        Return registro
    End Function
End Class
