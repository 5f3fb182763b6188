Partial Public Class liquidacionesagentes
    ' The invoice number: the one it has, or else the next of its series in the invoice's year, Serie/yyyy/nnnnn
    ' (the highest number of that series and year saved so far, plus one). Without a series it has none.
    Public Function ObtieneNumeroFactura() As String
        If Not String.IsNullOrEmpty(NumeroFactura) OrElse Not idSerieFactura.HasValue Then Return NumeroFactura
        Using bd = gestionseltefenEntities.NuevoContexto()
            Dim id = idSerieFactura.Value
            Dim serie = bd.seriesfacturas.Where(Function(x) x.idSerieFactura = id).Select(Function(x) x.Serie).FirstOrDefault()
            If serie Is Nothing Then Return NumeroFactura
            Dim prefijo = $"{serie}/{If(FechaFactura, Fecha).Year}/"
            Dim numeros = bd.liquidacionesagentes.Where(Function(x) x.idSerieFactura = id AndAlso x.NumeroFactura IsNot Nothing).Select(Function(x) x.NumeroFactura).ToList()
            Dim ultimo = numeros.Where(Function(x) x.StartsWith(prefijo)).Select(Function(x) CInt(Val(x.Substring(prefijo.Length)))).DefaultIfEmpty(0).Max()
            Return prefijo & (ultimo + 1).ToString("00000")
        End Using
    End Function
End Class
