' Report record of a refund transfer (ucGeneraTransferenciaExtornos): the receipts paid back.
Public Class PagoExtorno
    Public Property NumeroGeneracion As Decimal
    Public Property FechaGeneracion As Date
    Public Property Pagos As List(Of bdGestionSeltefen.vf_recibosextendidos)
End Class
