' Reports from templates stored in plantillas. The data layer finds the template; the rendering engine is the
' program's (Generador, set at start-up), so the data layer holds no UI library.
Public Class Informes
    Public Shared Property Generador As Func(Of Byte(), Object, IO.MemoryStream)

    Public Shared Function ObtienePlantilla(bd As gestionseltefenEntities, idPlantilla As Integer) As Byte()
        Dim p = bd.plantillas.First(Function(x) x.idPlantilla = idPlantilla)
        Return If(p.Plantilla, p.ficheros?.Fichero)
    End Function

    Public Shared Function GeneraPDF(bd As gestionseltefenEntities, idPlantilla As Integer, datos As IEnumerable) As IO.MemoryStream
        Return Genera(ObtienePlantilla(bd, idPlantilla), datos)
    End Function

    ' The PDF of a template over the data, through the program's engine.
    Friend Shared Function Genera(plantilla As Byte(), datos As Object) As IO.MemoryStream
        If Generador Is Nothing Then Throw New InvalidOperationException("No hay generador de informes: el programa debe asignar bdGestionSeltefen.Informes.Generador.")
        Return Generador(plantilla, datos)
    End Function
End Class
