Partial Public Class ficheroscompanias
    <Key> Public Property idFicheroCompania As Integer
    Public Property FechaCreacion As Date
    Public Property FechaError As Date?
    Public Property FechaProcesado As Date?
    Public Property idCompania As Integer
    Public Property Tipo As Integer
End Class
