Imports bdGestionSeltefen

' Accounting jobs of the data layer (fiscal years, account listings, payments to insurers, received invoices), called as the screens call them.
<Collection("BD")>
Public Class EjerciciosTests
    ''' <summary>
    ''' A fresh 8-hex-character tag for each test, since xUnit builds a new instance per test; it
    ''' goes into names and codes so a test can find its own rows in the shared database.
    ''' </summary>
    Private ReadOnly sufijo As String = Guid.NewGuid().ToString("N").Substring(0, 8)

    ''' <summary>
    ''' Takes the BD collection's fixture so that it is set up before these tests run; each test
    ''' opens its own contexts.
    ''' </summary>
    Public Sub New(bd As BaseDatosPrueba)
    End Sub

    <Fact>
    Public Sub AbreEjercicio_abre_el_año_natural_con_las_cuentas_del_anterior_da_el_abierto_y_rechaza_el_cerrado()
        Dim idNuevo As Integer
        Using bd = gestionseltefenEntities.NuevoContexto()
            ' The year before the one to be opened is 2191, closed because FechaCierre is set, and
            ' it belongs to company 7, so the test can see what is carried forward.
            Dim anterior As New ejercicioscontables With {.Descripcion = "E" & sufijo, .FechaInicio = #1/1/2191#, .FechaFin = #12/31/2191#, .FechaApertura = Now, .FechaCierre = Now, .idEmpresa = 7}
            anterior.cuentas.Add(New cuentas With {.NumeroCuenta = "4300000001", .Denominacion = "Clientes " & sufijo, .EsCuentaFinal = True, .Mote = "CLI", .Tipo = "CLIENTE"})
            anterior.cuentas.Add(New cuentas With {.NumeroCuenta = "430", .Denominacion = "Grupo"})
            bd.ejercicioscontables.AddObject(anterior)
            bd.SaveChanges()

            ' A mid-2192 date with a time still opens the whole calendar year, 1/1/2192 to
            ' 31/12/2192, and the name is taken from the year.
            Dim e = ejercicioscontables.AbreEjercicio(bd, #6/15/2192 10:30:00 AM#)
            Assert.Equal({#1/1/2192#, #12/31/2192#}, {e.FechaInicio, e.FechaFin})
            Assert.Equal("Ejercicio 2192", e.Descripcion)
            Assert.Equal(7, e.idEmpresa)
            ' A second date in the same year returns the very object already opened, not a new
            ' row.
            Assert.Same(e, ejercicioscontables.AbreEjercicio(bd, #12/31/2192#))
            ' 2191 is closed, so asking for it must throw.
            Assert.Throws(Of InvalidOperationException)(Function() ejercicioscontables.AbreEjercicio(bd, #3/1/2191#))
            ' With no earlier year to copy from, the new year gets company 0 and no accounts; this
            ' needs no year before 1901 in the database.
            Dim primero = ejercicioscontables.AbreEjercicio(bd, #5/1/1901#)
            Assert.Equal(0, primero.idEmpresa)
            Assert.Empty(primero.cuentas)
            idNuevo = e.idEjercicio
        End Using
        ' A new context, so what follows is read from the database and not from the objects the
        ' first context tracked.
        Using bd = gestionseltefenEntities.NuevoContexto()
            ' The failed call left exactly one year starting 1/1/2191.
            Assert.Equal(1, bd.ejercicioscontables.Count(Function(x) x.FechaInicio = #1/1/2191#))
            Dim c = bd.cuentas.Where(Function(x) x.idEjercicio = idNuevo).OrderBy(Function(x) x.NumeroCuenta).ToList()
            ' Ordered by number, "430" sorts before "4300000001", so c(1) is the customers
            ' account.
            Assert.Equal({"430", "4300000001"}, c.Select(Function(x) x.NumeroCuenta))
            Assert.Equal({"Clientes " & sufijo, "CLI", "CLIENTE"}, {c(1).Denominacion, c(1).Mote, c(1).Tipo})
            Assert.True(c(1).EsCuentaFinal)
            ' The name, Mote, Tipo and final flag are copied, but the balance starts again at
            ' zero.
            Assert.Equal(0D, c(1).TotalSaldo)
        End Using
    End Sub

    <Fact>
    Public Sub RellenaApuntesTemporales_ordena_por_fecha_y_acumula_el_saldo_con_o_sin_el_cierre()
        Dim idCuenta As Integer
        Using bd = gestionseltefenEntities.NuevoContexto()
            Dim u As New usuarios With {.Usuario = "c" & sufijo, .SHA1Passwd = "x", .gruposusuarios = New gruposusuarios With {.Nombre = "G" & sufijo}}
            Dim e As New ejercicioscontables With {.Descripcion = "E" & sufijo, .FechaInicio = #1/1/2193#, .FechaFin = #12/31/2193#, .FechaApertura = Now}
            Dim cta As New cuentas With {.NumeroCuenta = "5720000002", .Denominacion = "Banco " & sufijo, .EsCuentaFinal = True}
            e.cuentas.Add(cta)
            ' The tuples are (date, entry number, type, debit, credit), added out of order; A4,
            ' the closing, comes before A3, the regularization, and both fall on 31/12.
            For Each a In {(#3/1/2193#, 2, tiposasientos.Normal, 100D, 0D), (#1/1/2193#, 1, tiposasientos.Apertura, 50D, 0D),
                           (#12/31/2193#, 4, tiposasientos.Cierre, 0D, 120D), (#12/31/2193#, 3, tiposasientos.Regularizacion, 0D, 30D)}
                Dim asiento As New asientos With {.Fecha = a.Item1, .NumeroAsiento = a.Item2, .Tipo = a.Item3, .FechaIntroduccion = Now, .usuarios = u, .ejercicioscontables = e}
                asiento.apuntes.Add(New apuntes With {.Concepto = "A" & a.Item2, .Debe = a.Item4, .Haber = a.Item5, .cuentas = cta})
                bd.asientos.AddObject(asiento)
            Next
            bd.SaveChanges()
            idCuenta = cta.idCuenta
        End Using
        Using bd = gestionseltefenEntities.NuevoContexto()
            Dim cuenta = bd.cuentas.First(Function(x) x.idCuenta = idCuenta)
            cuenta.RellenaApuntesTemporales(True)
            ' The expected order is by date, and on 31/12 A3 comes before A4, so the order of
            ' insertion is not kept.
            Assert.Equal({"A1", "A2", "A3", "A4"}, cuenta.ApuntesTemporales.Select(Function(x) x.Concepto))
            ' Running debit minus credit gives 50, 50+100=150, 150-30=120 and 120-120=0.
            Assert.Equal({50D, 150D, 120D, 0D}, cuenta.ApuntesTemporales.Select(Function(x) x.Saldo))
            cuenta.RellenaApuntesTemporales(False)
            ' False leaves out both 31/12 entries, the regularization as well as the closing.
            Assert.Equal({50D, 150D}, cuenta.ApuntesTemporales.Select(Function(x) x.Saldo))
        End Using
    End Sub

    <Fact>
    Public Sub ActualizaImportePago_suma_la_regularizacion_a_las_liquidaciones()
        Dim p As New pagosliquidacionescias With {.ImporteLiquidaciones = 1000.25D, .ImporteRegularizacion = -50.5}
        p.ActualizaImportePago()
        ' 1000.25 + (-50.5) = 949.75, compared to two decimals.
        Assert.Equal(949.75, p.ImportePago, 2)
    End Sub

    <Fact>
    Public Sub La_factura_recibida_calcula_linea_cuotas_IRPF_y_pendiente_redondeando_el_medio_centimo_hacia_arriba()
        Dim l As New detallesfacturasrecibidas With {.Cantidad = 2, .Precio = 50.2525D, .PorcentajeIVA = 21}
        l.RefrescaImporte()
        ' 2 x 50.2525 = 100.505, and rounding the half cent up gives 100.51; 21% of that is
        ' 21.1071, giving 21.11, and the total is 121.62.
        Assert.Equal({100.51D, 21.11D, 121.62D}, {l.Importe, l.ImporteIva, l.ImporteIvaIncluido})
        ' Paid: what its cash payments (costs, negative amounts) took out of the box, as ucFacturaRecibida sums it.
        Dim pago As New movimientoscaja With {.Importe = -100D}
        ' The -100 cash movement becomes a paid amount of 100, as the pending amount below shows.
        Dim f As New facturasrecibidas With {.BaseImponible1 = 100.5D, .PorcentajeIVA1 = 21, .BaseImponible2 = 9.8D, .PorcentajeIVA2 = 10, .PorcentajeIRPF = 15, .ImportePagado = pago.ImporteNegativo}
        f.RefrescaExtensiones()
        Assert.Equal({21.11D, 0.98D, 0D}, {f.CuotaIVA1.Value, f.CuotaIVA2.Value, f.CuotaIVA3.Value})
        ' 21% of 100.5 is 21.105, rounded up to 21.11 (to-even rounding would give 21.10), and 10%
        ' of 9.8 is 0.98; IRPF is 15% of 110.3 = 16.545, giving 16.55; the total is 110.3 + 22.09
        ' - 16.55 = 115.84, and 115.84 - 100 leaves 15.84 pending.
        Assert.Equal({110.3D, 22.09D, 16.55D, 115.84D, 15.84D}, {f.TotalBaseImponible, f.TotalIVA, f.IRPF, f.TotalFactura, f.ImportePendiente})
    End Sub
End Class
