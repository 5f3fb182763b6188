''' <summary>
''' Builds the complementary-data record for one declaration. It copies the period and key, sets
''' fixed flags and coefficients, and takes the contact name and phone from the enumerations row
''' coded DECCORREDORES.PERSONAENCARGADA.
''' </summary>
Public Class Complementarios

    Public Shared Function rellenarDatos(bd As bdGestionSeltefen.gestionseltefenEntities, trimestre As String, codigoXML As String) As DEC_ANUAL_DE_CORREDORESD_MOD00_DATOS_COMPLEMENTARIOS

        Dim doCompleme As New DEC_ANUAL_DE_CORREDORESD_MOD00_DATOS_COMPLEMENTARIOS

        Try

            ' FirstOrDefault yields Nothing when no row matches. Reading it at SNOMAPE then throws
            ' after the fixed fields are already set, and the empty Catch returns the record with
            ' the name and phone unset.
            Dim datos1 = bd.enumeraciones.FirstOrDefault(Function(x) x.Codigo = "DECCORREDORES.PERSONAENCARGADA")

            doCompleme.TRIMESTRE = trimestre
            doCompleme.CLAVE = codigoXML
            doCompleme.BLNEXCLUSIVIDAD = True
            doCompleme.BLNAPLICACOEFICIENTE = True
            doCompleme.NCODMETODOCALCULO = 1
            doCompleme.NVALDEDICADO = 1
            doCompleme.NVALTOTALDEDICADO = 1
            doCompleme.NVALCOEFICIENTE = 100
            doCompleme.SNOMAPE = datos1.ValorAlfabetico1.ToUpper()
            doCompleme.NVALTFNO = datos1.ValorNumerico1.ToString()
        Catch ex As Exception

        End Try

        Return doCompleme
    End Function
End Class
