Partial Public Class actualizacionessiniestros_eiac
    ''' <summary>
    ''' idSiniestroEIAC ties the update to a claim by plain id, with no navigation property.
    ''' </summary>
    <Key> Public Property idActualizacionEIAC As Integer
    Public Property Fecha As Date
    Public Property idSiniestroEIAC As Integer
    Public Property Descripcion As String
End Class
