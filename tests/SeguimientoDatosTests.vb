Imports bdGestionSeltefen

' Values that jobs read from the data layer, followed from their readers (K1). Each test adds its own rows, told apart
' by a random suffix.
<Collection("BD")>
Public Class SeguimientoDatosTests
    Private ReadOnly sufijo As String = Guid.NewGuid().ToString("N").Substring(0, 8)

    Public Sub New(bd As BaseDatosPrueba)
    End Sub

    ' K1 sums each agent's receipts with .Value (ProcesosYListados.10); a receipt imported without commission (D4/D5 for
    ' an insurer with no rate, as ucRecibo leaves it) counts 0 instead of stopping the listing.
    <Fact>
    Public Sub K1_suma_los_recibos_sin_comision_como_cero()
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

    ' I1 generates the closing and opening entries again by deleting the previous ones (ucEjercicioContable), lines and all.
    <Fact>
    Public Sub I1_borra_el_asiento_de_cierre_anterior_con_sus_apuntes()
        Dim idAsiento As Integer
        Using bd = gestionseltefenEntities.NuevoContexto()
            Dim e As New ejercicioscontables With {.Descripcion = "E" & sufijo, .FechaInicio = #1/1/2990#, .FechaFin = #12/31/2990#, .FechaApertura = Now}
            Dim a As New asientos With {.ejercicioscontables = e, .Fecha = e.FechaFin, .FechaIntroduccion = Now, .Tipo = tiposasientos.Cierre,
                .usuarios = New usuarios With {.Usuario = "u" & sufijo, .SHA1Passwd = "x", .gruposusuarios = New gruposusuarios With {.Nombre = "G" & sufijo}}}
            a.apuntes.Add(New apuntes With {.cuentas = New cuentas With {.ejercicioscontables = e, .NumeroCuenta = "12900000", .EsCuentaFinal = True}, .Debe = 1, .Concepto = "C"})
            bd.asientos.AddObject(a)
            bd.SaveChanges()
            idAsiento = a.idAsiento
        End Using
        Using bd = gestionseltefenEntities.NuevoContexto()
            bd.asientos.DeleteObject(bd.asientos.First(Function(x) x.idAsiento = idAsiento))
            bd.GuardarCambios()
            Assert.False(bd.apuntes.Any(Function(x) x.idAsiento = idAsiento))
        End Using
    End Sub
End Class
