' Kinds of accounting entry (asientos.Tipo). Not a table: the list the screens offer.
Public Class tiposasientos
    Public Property idTipoAsiento As Integer
    Public Property Descripcion As String
    Public Const Normal As Integer = 0
    Public Const Apertura As Integer = 1
    Public Const Regularizacion As Integer = 2
    Public Const Cierre As Integer = 3
    Public Shared ReadOnly Property ListadoTiposAsientos As IEnumerable = New List(Of tiposasientos) From {
        New tiposasientos With {.idTipoAsiento = Normal, .Descripcion = "Normal"},
        New tiposasientos With {.idTipoAsiento = Apertura, .Descripcion = "Apertura"},
        New tiposasientos With {.idTipoAsiento = Regularizacion, .Descripcion = "Regularización"},
        New tiposasientos With {.idTipoAsiento = Cierre, .Descripcion = "Cierre"}}
End Class
