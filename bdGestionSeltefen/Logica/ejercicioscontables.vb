Partial Public Class ejercicioscontables
    ' Opens the calendar year that holds the date (1 January to 31 December) for the company of the latest year,
    ' copying that year's accounts. Returns the year already open for the date if there is one; a closed one is an error.
    Public Shared Function AbreEjercicio(bd As gestionseltefenEntities, fecha As Date) As ejercicioscontables
        Dim d = fecha.Date
        Dim abierto = bd.ejercicioscontables.FirstOrDefault(Function(x) x.FechaInicio <= d AndAlso x.FechaFin >= d AndAlso x.FechaCierre Is Nothing)
        If abierto IsNot Nothing Then Return abierto
        If bd.ejercicioscontables.Any(Function(x) x.FechaInicio <= d AndAlso x.FechaFin >= d) Then Throw New InvalidOperationException($"El ejercicio del {d:dd/MM/yyyy} está cerrado.")
        Dim anterior = bd.ejercicioscontables.Where(Function(x) x.FechaInicio < d).OrderByDescending(Function(x) x.FechaInicio).FirstOrDefault()
        Dim e As New ejercicioscontables With {.Descripcion = "Ejercicio " & d.Year, .FechaInicio = New Date(d.Year, 1, 1), .FechaFin = New Date(d.Year, 12, 31),
            .FechaApertura = Utilidades.AhoraMysql(bd), .idEmpresa = If(anterior Is Nothing, 0, anterior.idEmpresa)}
        bd.ejercicioscontables.AddObject(e)
        If anterior IsNot Nothing Then
            For Each c In anterior.cuentas.ToList()
                e.cuentas.Add(New cuentas With {.NumeroCuenta = c.NumeroCuenta, .Denominacion = c.Denominacion, .EsCuentaFinal = c.EsCuentaFinal, .Mote = c.Mote,
                    .Tipo = c.Tipo, .idEmpresaAmortizacion = c.idEmpresaAmortizacion, .Observaciones = c.Observaciones})
            Next
        End If
        bd.SaveChanges()
        Return e
    End Function
End Class

Partial Public Class ejercicioscontables
    ' The year's opening entry and its closing (regularisation) entry, by asientos.Tipo; Nothing while not generated.
    <NotMapped> Public ReadOnly Property AsientoApertura As asientos
        Get
            Return asientos.FirstOrDefault(Function(x) x.Tipo = tiposasientos.Apertura)
        End Get
    End Property
    <NotMapped> Public ReadOnly Property AsientoRegularizacion As asientos
        Get
            Return asientos.FirstOrDefault(Function(x) x.Tipo = tiposasientos.Regularizacion)
        End Get
    End Property
End Class
