' Report record of the payments to insurers generated together (ucPagosLiquidacionesCias).
Public Class GrupoLiquidacionCias
    Public Property NumeroGeneracion As Decimal
    Public Property FechaGeneracion As Date
    Public Property Pagos As List(Of bdGestionSeltefen.pagosliquidacionescias)
End Class
