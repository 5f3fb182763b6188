Partial Public Class cajas
    <Key> Public Property idCaja As Integer
    Public Property CuentaContable As String
    Public Property Descripcion As String
    ''' <summary>
    ''' Optional date, while Codigo and CuentaContable are plain text.
    ''' </summary>
    Public Property FechaBaja As Date?
    Public Property IBAN As String
    Public Property Codigo As String
End Class
