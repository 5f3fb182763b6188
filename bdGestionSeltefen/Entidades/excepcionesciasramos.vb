Partial Public Class excepcionesciasramos
    <Key> Public Property idExcepcion As Integer
    Public Property Comision As Decimal
    Public Property Cuenta As String
    Public Property ejercicio As String
    ''' <summary>
    ''' ramos here is a String column, not a navigation to the ramos class.
    ''' </summary>
    Public Property ramos As String
End Class
