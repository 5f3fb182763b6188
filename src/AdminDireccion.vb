Imports Microsoft.VisualBasic
Imports System

Public Class AdminDireccion


    ''' <summary>
    ''' Fills one director or manager row. esResponsable decides whether organ type and charge come
    ''' from the enumeration entry or are fixed.
    ''' </summary>
    Public Shared Function rellenarDatos(ByVal bd As bdGestionSeltefen.gestionseltefenEntities, ByVal trimestre As String, ByVal codigoXML As String, ByVal directivo As bdGestionSeltefen.enumeraciones, ByVal esResponsable As Boolean) As DEC_ANUAL_DE_CORREDORESD_MOD02_ADMIN_DIRECCION

        Dim registro As New DEC_ANUAL_DE_CORREDORESD_MOD02_ADMIN_DIRECCION

        Try

            registro.TRIMESTRE = CDate(trimestre)
            registro.CLAVE = codigoXML
            registro.SCODCIFADMIN = directivo.ValorAlfabetico1
            ' The document type is always 1, whatever the entry holds.
            registro.SCODTIPODOCUMENTO = 1
            registro.SDESADMIN = directivo.ValorAlfabeticoLargo
            registro.SCODGEN = directivo.ValorNumerico1
            registro.DFECALTA = directivo.Fecha1

            ' For the responsible person, organ type 2 and charge 54 are fixed, as the field notes
            ' below state. The start date then comes from Fecha2 instead of Fecha1.
            If esResponsable Then
                registro.SCODTIPOORGANO = 2
                registro.SCODCARGO = 54
                registro.DFECALTA = directivo.Fecha2
            Else
                registro.SCODTIPOORGANO = directivo.ValorNumerico3
                ' The charge is left-padded to two digits, so 5 becomes "05". Values of three or
                ' more digits are kept unchanged.
                registro.SCODCARGO = directivo.ValorNumerico2.ToString.PadLeft(2, "0")
                registro.DFECALTA = directivo.Fecha1
            End If

            '01 1ª LETRA DEL NIF Alfabético M Codificado ENUM.CAMPO1_MOD02ADMIN 
            '02 TIPO DE DOCUMENTO Numérico M Codificado ENUM.CAMPO2_MOD02ADMIN 
            '03 ADMIN EN DIRECCIÓN Alfabético M Descripción ENUM.DESC_MOD02ADMIN 

            '04 CÓDIGO GENERO Numérico M Codificado ENUM.CAMPO4_MOD02ADMIN 
            '05 TIPO DE ÓRGANO Numerico M Codificado ENUM.CAMPO5_MOD02ADMIN (para Responsable Fijo 2)
            '06 CARGO Numerico M Codificado ENUM.CAMPO3_MOD02ADMIN (para Responsable Fijo 54)
            '07 FECHA DE ALTA Fecha D Fecha ENUM.FECHA_MOD02ADMIN


        Catch ex As Exception

        End Try

        Return registro
    End Function

End Class
