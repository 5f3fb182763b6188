Partial Public Class asientos
    ' Fills the screen's helper fields from the navigations: the year's description and, for each line whose account
    ' is loaded, the account's number and name (lines still without an account keep what was typed).
    Public Sub RellenaCuentaTmp()
        EjercicioTmp = ejercicioscontables?.Descripcion
        For Each a In apuntes
            Dim c = a.cuentas
            If c Is Nothing Then Continue For
            a.NumeroCuentaTmp = c.NumeroCuenta
            a.DescripcionCuentaTmp = c.Denominacion
        Next
    End Sub

    ' After saving: the helper fields again, from what was saved.
    Public Sub RefrescaExtensiones()
        RellenaCuentaTmp()
    End Sub
End Class
