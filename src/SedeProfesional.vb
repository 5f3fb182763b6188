''' <summary>
''' Fills the professional-office record from the first enumerations row whose code contains
''' DECCORREDORES.MODELO1.1_SEDEPRO, mapping four numeric values to staff and affected counts and
''' the text value to NVALPRIMAS.
''' </summary>
Public Class SedeProfesional

    Public Shared Function rellenarDatos(bd As bdGestionSeltefen.gestionseltefenEntities, trimestre As String, codigoXML As String) As DEC_ANUAL_DE_CORREDORESD_MOD1_SEDE_PROFESIONAL

        Dim doSedeProf As New DEC_ANUAL_DE_CORREDORESD_MOD1_SEDE_PROFESIONAL

        Try

            ' First throws when no code matches. Because this runs before any assignment, the
            ' swallowed exception returns a record with nothing set. Contains also matches longer
            ' codes that include this text.
            Dim datos1 = bd.enumeraciones.First(Function(x) x.Codigo.Contains("DECCORREDORES.MODELO1.1_SEDEPRO"))

            doSedeProf.TRIMESTRE = trimestre
            doSedeProf.CLAVE = codigoXML
            doSedeProf.NCODREGIMEN = 2
            doSedeProf.NVALPERSONAL_H = datos1.ValorNumerico1
            doSedeProf.NVALPERSONAL_M = datos1.ValorNumerico2
            doSedeProf.NVALAFECTO_H = datos1.ValorNumerico3
            doSedeProf.NVALAFECTO_M = datos1.ValorNumerico4
            doSedeProf.NVALNOAFECTO_H = 0
            doSedeProf.NVALNOAFECTO_M = 0
            doSedeProf.NVALPRIMAS = datos1.ValorAlfabetico1
        Catch ex As Exception

        End Try

        Return doSedeProf
    End Function
End Class
