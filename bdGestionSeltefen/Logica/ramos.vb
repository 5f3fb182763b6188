Partial Public Class ramos
    Public Shared ReadOnly Property ListadoRamos As List(Of ramos)
        Get
            Using bd = gestionseltefenEntities.NuevoContexto()
                Return bd.ramos.OrderBy(Function(x) x.Codigo).ToList()
            End Using
        End Get
    End Property

    ' Moves what points to the old branch (policies, documents to request, the insurers' DGS branches) to the new
    ' one, deletes the old branch's agent and insurer commissions (as dxwEliminarRamo tells the user), then deletes
    ' the old branch. False when either branch is missing or they are the same.
    Public Shared Function EliminarRamo(bd As gestionseltefenEntities, idRamoAnterior As Integer, idRamoNuevo As Integer) As Boolean
        If idRamoAnterior = idRamoNuevo Then Return False
        Dim anterior = bd.ramos.FirstOrDefault(Function(x) x.idRamo = idRamoAnterior)
        If anterior Is Nothing OrElse Not bd.ramos.Any(Function(x) x.idRamo = idRamoNuevo) Then Return False
        For Each p In bd.polizassg.Where(Function(x) x.idRamo = idRamoAnterior).ToList()
            p.idRamo = idRamoNuevo
        Next
        For Each c In bd.comisionesagentes.Where(Function(x) x.idRamo = idRamoAnterior).ToList()
            bd.comisionesagentes.DeleteObject(c)
        Next
        For Each c In bd.comisionescompanias.Where(Function(x) x.idRamo = idRamoAnterior).ToList()
            bd.comisionescompanias.DeleteObject(c)
        Next
        For Each r In bd.CreateObjectSet(Of ramosdgscompania)().Where(Function(x) x.idRamoSeltefen = idRamoAnterior).ToList()
            r.idRamoSeltefen = idRamoNuevo
        Next
        For Each d In bd.documentosasolicitar.Where(Function(x) x.idRamo = idRamoAnterior).ToList()
            d.idRamo = idRamoNuevo
        Next
        bd.ramos.DeleteObject(anterior)
        bd.SaveChanges()
        Return True
    End Function
End Class
