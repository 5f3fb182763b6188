Imports System.ComponentModel

Partial Public Class recibos
    Implements INotifyPropertyChanged
    Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

    ' Shows the sub-agent after the code set or cleared it.
    Public Sub RefrescaNombreSubAgente()
        RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(NameOf(idSubagente)))
        RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(NameOf(subagentes)))
    End Sub

    ' Mails the summary of an incorporation of insurers' receipts to the address in enumeraciones CONF.EMAILEIAC
    ' (nothing is sent when it is not configured).
    Public Shared Sub GeneraEmailRecibosIncorporados(Incorporados As List(Of ReciboAIncorporar), Anulados As List(Of ReciboAIncorporar), NoIncorporados As List(Of ReciboAIncorporar), Actualizados As List(Of ReciboAIncorporar), ParcialmentePagados As List(Of ReciboAIncorporar))
        Using bd = gestionseltefenEntities.NuevoContexto()
            Dim destino = bd.enumeraciones.Where(Function(x) x.Codigo = "CONF.EMAILEIAC").Select(Function(x) x.ValorAlfabetico1).FirstOrDefault()
            If String.IsNullOrEmpty(destino) Then Return
            Dim cta = bd.cuentascorreo.FirstOrDefault(Function(x) x.Codigo = Utilidades.CuentaCorreoErrores)
            Dim cuerpo As New Text.StringBuilder
            For Each g In {("Recibos incorporados", Incorporados), ("Recibos anulados", Anulados), ("Recibos actualizados", Actualizados),
                           ("Recibos pagados parcialmente en la compañía", ParcialmentePagados), ("Recibos no incorporados", NoIncorporados)}
                Dim l = If(g.Item2, New List(Of ReciboAIncorporar))
                cuerpo.AppendLine($"{g.Item1}: {l.Count}")
                For Each r In l
                    cuerpo.AppendLine($"  {r.Código_Recibo} {r.Número_Póliza} {r.Tomador} {r.Total_Recibo:N2}{If(String.IsNullOrEmpty(r.Mensaje), "", ": " & r.Mensaje)}")
                Next
            Next
            correos.GeneraRegistroCorreo(bd, "Incorporación de recibos de compañías", cuerpo.ToString(), cta, destino, "", "", Nothing, False, "", "")
        End Using
    End Sub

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
