Partial Public Class avant2__suborganizaciones
    ''' <summary>
    ''' Only a key and a text codigo are declared.
    ''' </summary>
    <Key> Public Property idSuborganizacion As Integer
    Public Property codigo As String
End Class
