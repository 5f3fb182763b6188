Partial Public Class documentospolizassg
    ' Adds to the policy one pending document (no file yet) per document to request of its branch: the ones
    ' chosen (idsSeleccionados), or, when Nothing (supplements), every active one of the branch. Not saved here.
    Public Shared Sub GeneraDocumentosASolicitar(bd As gestionseltefenEntities, poliza As polizassg, idsSeleccionados As List(Of Integer))
        Dim idRamo = poliza.idRamo
        Dim q = bd.documentosasolicitar.Where(Function(x) x.idRamo = idRamo)
        q = If(idsSeleccionados Is Nothing, q.Where(Function(x) Not x.FechaBaja.HasValue), q.Where(Function(x) idsSeleccionados.Contains(x.idDocumento)))
        Dim ahora = Utilidades.AhoraMysql(bd)
        For Each d In q.ToList()
            Dim idDoc = d.idDocumento
            If poliza.documentospolizassg.Any(Function(x) x.idDocumentoASolicitar = idDoc AndAlso x.NumeroSuplemento = poliza.NumeroSuplemento) Then Continue For
            poliza.documentospolizassg.Add(New documentospolizassg With {.idDocumentoASolicitar = idDoc, .Descripcion = d.Documento, .Fecha = ahora,
                .Obligatorio = d.Obligatorio, .NumeroSuplemento = poliza.NumeroSuplemento, .Tipo = d.idTipo})
        Next
    End Sub
End Class
