' View vf_recibosextendidos_ti: receipts with the policy number and supplement, for filling workbooks by number.
Partial Public Class vf_recibosextendidos_ti
    ''' <summary>
    ''' idRecibo is the key; FechaEfecto and FechaVencimiento are non-nullable dates that every row
    ''' must supply, and TotalRecibo is the only amount and may be Nothing.
    ''' </summary>
    <Key> Public Property idRecibo As Integer
    Public Property idPoliza As Integer
    Public Property CodigoRecibo As String
    Public Property NumeroRecibo As String
    Public Property NumeroPoliza As String
    Public Property NumeroSuplemento As String
    Public Property Compania As String
    Public Property Ramo As String
    Public Property Tomador As String
    Public Property CIFTomador As String
    Public Property Matricula As String
    Public Property FechaEfecto As Date
    Public Property FechaVencimiento As Date
    Public Property FechaBaja As Date?
    Public Property FechaPago As Date?
    Public Property TotalRecibo As Double?
End Class
