' Kinds of accounting entry (asientos.Tipo). Not a table: the list the screens offer. The values are those
' ucEjercicioContable writes and renumbers: 0 ordinary (every automatic posting too), 1 opening, 2 closing; the
' closing entry is the year's regularisation (groups 6 and 7 to 129).
Public Class tiposasientos
    Public Property idTipoAsiento As Integer
    Public Property Descripcion As String
    Public Const Normal As Integer = 0
    Public Const Apertura As Integer = 1
    Public Const Cierre As Integer = 2
    Public Const Regularizacion As Integer = Cierre
    Public Shared ReadOnly Property ListadoTiposAsientos As IEnumerable = New List(Of tiposasientos) From {
        New tiposasientos With {.idTipoAsiento = Normal, .Descripcion = "Normal"},
        New tiposasientos With {.idTipoAsiento = Apertura, .Descripcion = "Apertura"},
        New tiposasientos With {.idTipoAsiento = Cierre, .Descripcion = "Cierre (regularización)"}}
End Class
