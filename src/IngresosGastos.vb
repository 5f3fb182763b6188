''' <summary>
''' Builds the income-and-expenses record with the supplied period and key and all twenty-one NVALIG
''' fields set to 0. The database context is accepted but not queried.
''' </summary>
Public Class IngresosGastos

    Public Shared Function rellenarDatos(bd As bdGestionSeltefen.gestionseltefenEntities, trimestre As String, codigoXML As String) As DEC_ANUAL_DE_CORREDORESD_MOD31_INGRESOS_GASTOS

        Dim doIngresos As New DEC_ANUAL_DE_CORREDORESD_MOD31_INGRESOS_GASTOS

        Try

            doIngresos.TRIMESTRE = trimestre
            doIngresos.CLAVE = codigoXML
            ' Each line item is a literal zero, and nothing else in this method sets these fields,
            ' so any non-zero figure has to be assigned here.
            doIngresos.NVALIG01 = 0
            doIngresos.NVALIG02 = 0
            doIngresos.NVALIG03 = 0
            doIngresos.NVALIG04 = 0
            doIngresos.NVALIG05 = 0
            doIngresos.NVALIG06 = 0
            doIngresos.NVALIG07 = 0
            doIngresos.NVALIG08 = 0
            doIngresos.NVALIG09 = 0
            doIngresos.NVALIG10 = 0
            doIngresos.NVALIG11 = 0
            doIngresos.NVALIG12 = 0
            doIngresos.NVALIG13 = 0
            doIngresos.NVALIG14 = 0
            doIngresos.NVALIG15 = 0
            doIngresos.NVALIG16 = 0
            doIngresos.NVALIG17 = 0
            doIngresos.NVALIG18 = 0
            doIngresos.NVALIG19 = 0
            doIngresos.NVALIG20 = 0
            doIngresos.NVALIG21 = 0
        Catch ex As Exception

        End Try

        Return doIngresos
    End Function
End Class
