Imports bdGestionSeltefen

Partial Public Class FuncionesDinamicas

    ' Prints the report template idPlantilla over Datos, showing the print dialog.
    Friend Shared Sub ImprimeDocumento(Datos As Object, idPlantilla As Integer)
        Dim bd = gestionseltefenEntities.NuevoContexto(False, False, True, Nothing, True, Nothing)
        Informes.ImprimeXtraReport(bd, idPlantilla, Datos)
    End Sub

End Class
