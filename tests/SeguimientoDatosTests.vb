Imports bdGestionSeltefen

' Values that jobs read from the data layer, followed from their readers (the production by agents). Each test adds its own rows, told apart
' by a random suffix.
<Collection("BD")>
Public Class SeguimientoDatosTests
    Private ReadOnly sufijo As String = Guid.NewGuid().ToString("N").Substring(0, 8)

    Public Sub New(bd As BaseDatosPrueba)
    End Sub

    ' The production by agents sums each agent's receipts with .Value (ProcesosYListados.ProduccionAgentes); a receipt imported without commission (EIAC or Patria Hispania import for
    ' an insurer with no rate, as ucRecibo leaves it) counts 0 instead of stopping the listing.
    <Fact>
    Public Sub La_produccion_por_agentes_suma_los_recibos_sin_comision_como_cero()
        Using bd = gestionseltefenEntities.NuevoContexto()
            Dim p As New polizassg With {.NumeroPoliza = "K" & sufijo, .agentes = New agentes With {.Codigo = "A" & sufijo, .Nombre = "Agente"},
                .companias = New companias With {.Codigo = sufijo, .Nombre = "Cía", .FechaAlta = Today}, .ramos = New ramos With {.Codigo = "R" & sufijo},
                .FechaEfecto = #1/1/2030#, .FechaVencimiento = #1/1/2031#, .FechaModificacion = Now}
            Dim r As New recibos With {.CodigoRecibo = sufijo & "/1", .polizassg = p, .idTipo = bd.enumeraciones.First(Function(e) e.Codigo = "TRC.C").idEnumeracion,
                .FechaEfecto = #1/1/2030#, .FechaVencimiento = #1/1/2031#, .FechaInicio = #1/1/2030#, .FechaModificacion = Now, .TotalRecibo = 100}
            bd.recibos.AddObject(r)
            bd.SaveChanges()
            Dim l = bd.vf_recibos_estadisticas.Where(Function(x) x.idRecibo = r.idRecibo).ToList
            Assert.Equal({100.0, 0, 0, 0}, {l.Sum(Function(y) y.TotalRecibo.Value), l.Sum(Function(y) y.TotalComision.Value), l.Sum(Function(y) y.ComisionAgente.Value),
                l.Sum(Function(y) y.SeltefenComisionTotal.Value)})
        End Using
    End Sub
End Class
