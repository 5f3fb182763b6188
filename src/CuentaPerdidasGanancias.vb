Imports Microsoft.VisualBasic
Imports System

Public Class CuentaPerdidasGanancias


    Public Shared Function rellenarDatos(ByVal bd As bdGestionSeltefen.gestionseltefenEntities, ByVal trimestre As String, ByVal codigoXML As String, ByVal funcionesXML As UtilidadesXMLCorredores) As DEC_ANUAL_DE_CORREDORESD_MOD32_CUENTA_PERDIDASYGANANCIAS

        Dim registro As New DEC_ANUAL_DE_CORREDORESD_MOD32_CUENTA_PERDIDASYGANANCIAS


        Try


            registro.TRIMESTRE = CDate(trimestre)

            registro.CLAVE = codigoXML
            Dim cuentas() As String = {"705", "754"}

            registro.NVALCPG01 = funcionesXML.calcularContabilidad(cuentas)
            ' The one total from 705 and 754 fills the first three lines.
            registro.NVALCPG02 = registro.NVALCPG01
            registro.NVALCPG03 = registro.NVALCPG01
            registro.NVALCPG04 = 0
            registro.NVALCPG05 = 0


            cuentas = {"610"}

            ' These groups are negated before storage, so the subtotal below can simply add every
            ' line. For example, NVALCPG01 of 1000 and a 610 result of 200 give NVALCPG06 of -200
            ' and a combined 800 toward NVALCPG22.
            registro.NVALCPG06 = funcionesXML.calcularContabilidad(cuentas) * -1

            registro.NVALCPG07 = 0

            cuentas = {"621", "622", "623", "625", "626", "627", "628", "629"}

            registro.NVALCPG08 = funcionesXML.calcularContabilidad(cuentas) * -1

            registro.NVALCPG09 = 0
            registro.NVALCPG10 = 0
            registro.NVALCPG11 = 0

            cuentas = {"640", "642", "649"}

            registro.NVALCPG12 = funcionesXML.calcularContabilidad(cuentas) * -1
            registro.NVALCPG13 = registro.NVALCPG12

            registro.NVALCPG14 = 0

            cuentas = {"678"}

            registro.NVALCPG15 = funcionesXML.calcularContabilidad(cuentas) * -1
            registro.NVALCPG16 = registro.NVALCPG15
            registro.NVALCPG17 = 0

            cuentas = {"681"}

            registro.NVALCPG18 = funcionesXML.calcularContabilidad(cuentas) * -1
            registro.NVALCPG19 = 0
            registro.NVALCPG20 = 0
            registro.NVALCPG21 = 0

            registro.NVALCPG22 = registro.NVALCPG01 + registro.NVALCPG06 + registro.NVALCPG08 + registro.NVALCPG12 + registro.NVALCPG15 + registro.NVALCPG18

            ' These accounts are kept out of the NVALCPG01 set. They therefore reach NVALCPG29
            ' only through NVALCPG28.
            cuentas = {"752", "769", "778"}

            registro.NVALCPG23 = funcionesXML.calcularContabilidad(cuentas)

            registro.NVALCPG23A = registro.NVALCPG23
            registro.NVALCPG23B = 0
            registro.NVALCPG24 = 0
            registro.NVALCPG24A = 0
            registro.NVALCPG24B = 0
            registro.NVALCPG25 = 0
            registro.NVALCPG26 = 0
            registro.NVALCPG27 = 0

            registro.NVALCPG28 = (registro.NVALCPG23 + registro.NVALCPG24 + registro.NVALCPG25 + registro.NVALCPG26 + registro.NVALCPG27)

            registro.NVALCPG29 = registro.NVALCPG22 + registro.NVALCPG28

            cuentas = {"630", "631", "633"}

            registro.NVALCPG30 = funcionesXML.calcularContabilidad(cuentas) * -1

            ' NVALCPG30 is negated, so a 630 group result of 100 turns NVALCPG29 of 850 into
            ' NVALCPG31 of 750.
            registro.NVALCPG31 = (registro.NVALCPG29) + (registro.NVALCPG30)


        Catch ex As Exception
            Throw
        End Try

        Return registro


    End Function

End Class
