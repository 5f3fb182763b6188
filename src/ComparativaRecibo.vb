''' <summary>
''' Pairs a receipt with the totals of a previous receipt and derives the commission and amount
''' differences between them, alongside descriptive policy fields.
''' </summary>
Public Class ComparativaRecibo

    Public Property CodigoRecibo As String

    Public Property NumeroPoliza As String
    Public Property CodigoReciboAnterior As String
    Public Property NumeroPolizaAnterior As String
    Public Property Tipo As String
    Public Property Tomador As String
    Public Property TotalComision As Double
    Public Property TotalRecibo As Double

    Public Property TotalComisionAnterior As Double
    Public Property TotalReciboAnterior As Double

    Public ReadOnly Property DiferenciaComision As Double
        Get
            ' Subtracts the previous total from the current one and rounds to cents, with halves
            ' going away from zero; for example, 10.125 minus 0 gives 10.13.
            Return Math.Round(Me.TotalComision - Me.TotalComisionAnterior, 2, MidpointRounding.AwayFromZero)
        End Get
    End Property

    Public ReadOnly Property DiferenciaRecibo As Double
        Get
            ' Follows the same rounding rule, so a negative result means the current receipt total
            ' is lower than the previous one.
            Return Math.Round(Me.TotalRecibo - Me.TotalReciboAnterior, 2, MidpointRounding.AwayFromZero)
        End Get
    End Property

    Public Property Matricula As String
    Public Property FechaEfecto As Object
    Public Property Compania As String
    Public Property Agente As String
    Public Property SubAgente As String
    Public Property Ramo As String
    Public Property BienesAsegurados As String
    Public Property Oficina As String
    Public Property CIFTomador As String

End Class
