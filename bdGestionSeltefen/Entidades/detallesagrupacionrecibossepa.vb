' One detail per SEPA grouping: the grouping's detail screen opens it by idAgrupacionRecibosSepa, and its receipts are those whose
' recibos.idAgrupacionRecibosSepa is that grouping.
Partial Public Class detallesagrupacionrecibossepa
    Public Property idDetalleAgrupacion As Integer
    <Key, DatabaseGenerated(DatabaseGeneratedOption.None)> Public Property idAgrupacionRecibosSepa As Integer
    <InverseProperty("detallesagrupacionrecibossepa")> Public Overridable Property recibos As ICollection(Of recibos) = New HashSet(Of recibos)
End Class
