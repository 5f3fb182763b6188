Imports bdGestionSeltefen

' Jobs followed from their menu rows. Each test adds its own rows, told apart by a random suffix.
<Collection("BD")>
Public Class SeguimientoTrabajosMenuTests
    Private ReadOnly sufijo As String = Guid.NewGuid().ToString("N").Substring(0, 8)

    Public Sub New(bd As BaseDatosPrueba)
    End Sub

    ' ucRegularizaRecibosDesdeExcel saves a regularisation settlement of receipts of any agents, with no agent of
    ' its own; the agent settlements list shows it from vf_liquidacionesagentesverifactu.
    <Fact>
    Public Sub La_regularizacion_sin_agente_se_guarda_y_se_lista()
        Using bd = gestionseltefenEntities.NuevoContextoCN()
            Dim p As New polizassg With {.NumeroPoliza = "D" & sufijo, .agentes = New agentes With {.Codigo = "A" & sufijo, .Nombre = "Agente"},
                .companias = New companias With {.Codigo = sufijo, .Nombre = "Cía", .FechaAlta = Today}, .ramos = New ramos With {.Codigo = "R" & sufijo},
                .FechaEfecto = #1/1/2030#, .FechaVencimiento = #1/1/2031#, .FechaModificacion = Now}
            bd.recibos.AddObject(New recibos With {.CodigoRecibo = sufijo & "/1", .polizassg = p, .idTipo = bd.enumeraciones.First(Function(e) e.Codigo = "TRC.C").idEnumeracion,
                .FechaEfecto = #1/1/2030#, .FechaVencimiento = #1/1/2031#, .FechaInicio = #1/1/2030#, .FechaModificacion = Now, .TotalRecibo = 100})
            bd.SaveChanges()
            Dim cr = sufijo & "/1"
            Dim rec = bd.vf_recibosextendidos.First(Function(x) x.CodigoRecibo = cr)
            Dim liq As New liquidacionesagentes With {.idTipoLiquidacion = bd.enumeraciones.First(Function(x) x.Codigo = "TIPLIQAG.REGUL").idEnumeracion, .Fecha = Now, .ReferenciaHP = "*NUEVO*"}
            bd.liquidacionesagentes.AddObject(liq)
            liq.liquidacionesagenterecibos.Add(New liquidacionesagenterecibos With {.idRecibo = rec.idRecibo, .Importe = rec.LiquidoCia})
            bd.SaveChanges()
            Assert.Null(bd.vf_liquidacionesagentesverifactu.First(Function(x) x.idLiquidacionAgente = liq.idLiquidacionAgente).idAgente)
        End Using
    End Sub

    ' ucPolizaAgrario: the Gestiones tab lists the policy's gestionespolizasagrario; a row added there is kept.
    <Fact>
    Public Sub Las_gestiones_de_la_poliza_agraria_se_guardan_con_ella()
        Dim id As Integer
        Using bd = gestionseltefenEntities.NuevoContexto()
            Dim p As New polizasagrario With {.poliza = "H" & sufijo, .agentes = New agentes With {.Codigo = "H" & sufijo},
                .companias = New companias With {.Codigo = sufijo, .Nombre = "Cía", .FechaAlta = Today}}
            p.gestionespolizasagrario.Add(New gestionespolizasagrario With {.Fecha = Today})
            bd.polizasagrario.AddObject(p)
            bd.SaveChanges()
            id = p.idPolizaAgrario
        End Using
        Using bd = gestionseltefenEntities.NuevoContexto()
            Assert.Equal(1, bd.polizasagrario.First(Function(x) x.idPolizaAgrario = id).gestionespolizasagrario.Count)
        End Using
    End Sub
End Class
