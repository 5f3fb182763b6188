Partial Public Class logs
    <Key> Public Property idLog As Integer
    Public Property id As Integer
    Public Property idRelacionado As Integer
    ''' <summary>
    ''' The value is kept as raw bytes, not text, so anyone reading it must decode it.
    ''' </summary>
    Public Property LogXML As Byte()
    Public Property Tabla As String
    Public Property Fecha As Date?
    Public Property Usuario As String
End Class
