Partial Public Class ficheroscompanias
    <Key> Public Property idFicheroCompania As Integer
    Public Property FechaCreacion As Date
    Public Property FechaError As Date?
    Public Property FechaProcesado As Date?
    Public Property idCompania As Integer
    Public Property Tipo As Integer
    ' The file as the insurer sent it (its records in the layout of RegistrosFicheros).
    Public Property NombreFichero As String
    Public Property Contenido As String
End Class
