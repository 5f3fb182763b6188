Partial Public Class recibos
    Public Function AListadoBajas() As ListadoBajas
        Dim p = polizassg
        Dim t = p?.Tomador
        Return New ListadoBajas With {.CodigoRecibo = CodigoRecibo, .NumeroPoliza = p?.NumeroPoliza, .Compania = p?.companias?.Nombre, .Ramo = p?.ramos?.Descripcion,
            .Tomador = t?.RazonSocial, .CIFTomador = t?.CIF, .Telefono1 = t?.Telefono1, .Telefono2 = t?.Telefono2, .Email = t?.Email, .Matricula = p?.Matricula,
            .Agente = agentes?.Nombre, .FechaEfecto = FechaEfecto, .FechaVencimiento = FechaVencimiento, .FechaBaja = If(FechaBaja, p?.FechaBaja), .CausaBaja = CausaBaja,
            .TotalRecibo = TotalRecibo}
    End Function

    ' Posts the entries of the receipts paid to the agent (payment type TIPP.AG) that have no entry yet. Needs the
    ' entry layout of the accounting jobs; not implemented yet.
    Public Shared Function ContabilizaRecibosPagoAG() As Integer
        Throw New NotImplementedException("Contabilización de recibos con pago al agente.")
    End Function

    ' Reads receipts from the insurers' files. The file layouts are not in this repository yet.
    Public Shared Function ImportaRecibosFicsCias(bd As gestionseltefenEntities, ficheros As List(Of ficheroscompanias), criterioPeriodo As String, SoloNoProcesados As Boolean, IncluyeAnulados As Boolean, IncluyePagados As Boolean, ByRef duplicados As List(Of String), ByRef anulados As List(Of String), Optional Poliza As polizassg = Nothing) As List(Of ReciboAIncorporar)
        Throw New NotImplementedException("Lectura de recibos de los ficheros de compañías: falta el formato de los ficheros.")
    End Function

    Public Shared Sub GuardaRecibosEIAC(bd As gestionseltefenEntities, nuevos As List(Of ReciboAIncorporar), anulados As List(Of String), actualizados As List(Of ReciboAIncorporar), parcialmentePagados As List(Of ReciboAIncorporar), GeneraAsientos As Boolean, ficheros As List(Of ficheroscompanias), comisiones As List(Of comisionescompanias), comisionesAgentes As List(Of comisionesagentes), periodicidades As List(Of enumeraciones))
        Throw New NotImplementedException("Incorporación de recibos EIAC.")
    End Sub
End Class

Partial Public Class asientos
    Public Shared Function GeneraAsientoReciboPagadoEnCiaYaFacturado(bd As gestionseltefenEntities, recibo As recibos, idEjercicio As Integer) As asientos
        Throw New NotImplementedException("Asiento de recibo pagado en la compañía ya facturado.")
    End Function
End Class
