''' <summary>
''' Builds the investment record. NVALVALORACF is computed by calcularDatos, which passes arrays of
''' account codes to UtilidadesXMLCorredores.calcularContabilidad and combines the returned balances
''' into one figure, while NVALINVERSION and SCODMEDCOM are fixed. Failures are rethrown rather than
''' swallowed, so an error in the balance calculation reaches the caller instead of producing a
''' partly filled record.
''' </summary>
Public Class Inversion

    Public Shared Function rellenarDatos(bd As bdGestionSeltefen.gestionseltefenEntities, trimestre As String, codigoXML As String, funcionesXML As UtilidadesXMLCorredores) As DEC_ANUAL_DE_CORREDORESD_MOD31_32_INVERSION

        Dim doInversion As New DEC_ANUAL_DE_CORREDORESD_MOD31_32_INVERSION

        Try

            doInversion.TRIMESTRE = trimestre
            doInversion.CLAVE = codigoXML
            doInversion.NVALVALORACF = calcularDatos(funcionesXML)
            doInversion.NVALINVERSION = 0
            doInversion.SCODMEDCOM = False
        Catch ex As Exception
            ' A bare Throw rethrows the exception with its original stack trace kept.
            Throw
        End Try

        Return doInversion

    End Function

    ''' <summary>
    ''' Result is group1 − 610 + group3 − (610 + group5 + 631), so 610 is subtracted twice; 752, 769
    ''' and 778 count only in group3. Example: 1000 − 100 + 200 − (100 + 300 + 50) = 650.
    ''' </summary>
    Private Shared Function calcularDatos(funcionesXML As UtilidadesXMLCorredores) As Double

        ' declaracion de arrays

        Dim cuentas1(4) As String
        ' The literal replaces the array sized on the previous line, so each group holds exactly
        ' the codes in its literal; this one has two.
        cuentas1 = {"705", "754"}
        Dim cuentas2(0) As String
        cuentas2 = {"610"}

        Dim cuentas3(2) As String
        cuentas3 = {"752", "769", "778"}
        Dim cuentas4(0) As String
        cuentas4 = {"610"}

        Dim cuentas5(7) As String
        cuentas5 = {"621", "622", "623", "625", "626", "627", "628", "629"}
        Dim cuentas6(0) As String
        cuentas6 = {"631"}

        Dim a, a1, b As Double

        Dim dataca, datacb, datacc, datacd, datace, datacf As Double
        dataca = funcionesXML.calcularContabilidad(cuentas1)
        datacb = funcionesXML.calcularContabilidad(cuentas2)
        datacc = funcionesXML.calcularContabilidad(cuentas3)
        datacd = funcionesXML.calcularContabilidad(cuentas4)
        datace = funcionesXML.calcularContabilidad(cuentas5)
        datacf = funcionesXML.calcularContabilidad(cuentas6)

        a1 = dataca - datacb
        b = datacc
        a = a1 + b - (datacd + datace + datacf)

        Return a
    End Function

End Class
