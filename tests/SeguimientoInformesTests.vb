Imports bdGestionSeltefen

' Templates that report and letter jobs find by code (account listings) or list by group (travel expenses, cross-selling),
' rendered from their file as those jobs render them.
<Collection("BD")>
Public Class SeguimientoInformesTests
    Public Sub New(bd As BaseDatosPrueba)
        bdGestionSeltefen.Informes.Generador = AddressOf GestionSeltefen.Informes.GeneraPDF
    End Sub

    Private Shared Function Texto(pdf As Byte()) As String
        Return Text.Encoding.GetEncoding(1252).GetString(pdf)
    End Function

    <Fact>
    Public Sub El_listado_de_cuentas_la_liquidacion_de_viajes_y_la_carta_de_venta_cruzada_tienen_plantilla()
        Using bd = gestionseltefenEntities.NuevoContexto()
            ' ucCuentas actions 1 and 2 (Informes.MuestraImpresos): the listing of the chosen accounts, each with its
            ' entry lines and running balance (RellenaApuntesTemporales).
            Dim listado = bd.plantillas.First(Function(p) p.Codigo = "CONTA.DIACUEN")
            Dim cuentas As New List(Of cuentas) From {New cuentas With {.NumeroCuenta = "57200001", .Denominacion = "Banco"}}
            cuentas(0).apuntes.Add(New apuntes With {.Concepto = "Cobro recibo", .Debe = 30, .asientos = New asientos With {.Fecha = Today}})
            cuentas(0).RellenaApuntesTemporales(True)
            Dim doc = Texto(GestionSeltefen.Informes.GeneraPDF(listado, cuentas).ToArray)
            Assert.Contains("(NumeroCuenta: 57200001)", doc)
            Assert.Contains("(ApuntesTemporales:)", doc)
            Assert.Contains("(  Concepto: Cobro recibo)", doc)
            Assert.Contains("(  Saldo: " & 30.ToString() & ")", doc)
            ' The travel expense claim offers the templates of its group to print (Comun.ObtienePlantillas, without listings); the claim lists its
            ' destinations.
            Dim viajes = bd.plantillas.First(Function(p) p.enumeraciones.Codigo = "GRUPLA.LIQVIA" AndAlso Not p.TipoListado)
            Dim liquidacion As New List(Of liquidacionesviajes) From {New liquidacionesviajes With {.GastosKilometros = "120"}}
            liquidacion(0).destinos.Add(New destinos With {.Concepto = "Jaén"})
            doc = Texto(GestionSeltefen.Informes.GeneraPDF(viajes, liquidacion).ToArray)
            Assert.Contains("(GastosKilometros: 120)", doc)
            Assert.Contains("(  Concepto: Jaén)", doc)
            ' The cross-selling merges the letter chosen from its group, read from its file, once per client.
            Dim carta = bd.plantillas.First(Function(p) p.enumeraciones.Codigo = "GRUPLA.VENCRU")
            Dim cliente As New List(Of ve_entidades_venta_cruzada) From {New ve_entidades_venta_cruzada With {.RazonSocial = "Ana Pérez"}}
            Assert.Contains("(RazonSocial: Ana Pérez)", Texto(CombinacionCorrespondencia.Utilidades.FusionaPlantillaENPDF(carta.ficheros.Fichero, cliente, False)))
        End Using
    End Sub
End Class
