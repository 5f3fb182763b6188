Partial Public Class detallesagrupacionrecibossepa
    <Key> Public Property idDetalleAgrupacion As Integer
    Public Property idAgrupacionRecibosSepa As Integer
    Public Overridable Property recibos As ICollection(Of recibos) = New HashSet(Of recibos)
End Class
