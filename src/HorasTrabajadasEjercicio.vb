''' <summary>
''' Converts one enumerations row that describes a medium into an hours-worked record, taking the
''' medium code and the hours from that row.
''' </summary>
Public Class HorasTrabajadasEjercicio

    Public Shared Function rellenarDatos(hora As bdGestionSeltefen.enumeraciones, trimestre As String, codigoXML As String) As DEC_ANUAL_DE_CORREDORESD_MOD1_HORAS_TRABAJADAS_EJERCICIO

        Dim doHoras As New DEC_ANUAL_DE_CORREDORESD_MOD1_HORAS_TRABAJADAS_EJERCICIO

        Try

            doHoras.TRIMESTRE = trimestre
            doHoras.CLAVE = codigoXML
            doHoras.NCODMEDIO = hora.ValorAlfabetico1
            ' Total and affected hours copy the same two values, and non-affected hours are zero,
            ' so affected always equals total. For example, ValorNumerico1 = 120 gives NVALHORAS_H
            ' = NVALAFECTO_H = 120.
            doHoras.NVALHORAS_H = hora.ValorNumerico1
            doHoras.NVALHORAS_M = hora.ValorNumerico2
            doHoras.NVALAFECTO_H = hora.ValorNumerico1
            doHoras.NVALAFECTO_M = hora.ValorNumerico2
            doHoras.NVALNOAFECTO_H = 0
            doHoras.NVALNOAFECTO_M = 0
        Catch ex As Exception

        End Try

        Return doHoras
    End Function
End Class
