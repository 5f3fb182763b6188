' Report record of ucInformeAgrario: the summary lines of the agrarian report.
Public Class InformesAgrarios
    Public Property DatosLineas As List(Of LinInformesAgrarios)
End Class
