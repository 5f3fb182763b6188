Partial Public Class ejercicioscontables
    ''' <summary>
    ''' Primary key. FechaCierre is nullable, while the other three dates are required.
    ''' </summary>
    <Key> Public Property idEjercicio As Integer
    Public Property Descripcion As String
    Public Property FechaApertura As Date
    Public Property FechaCierre As Date?
    Public Property FechaFin As Date
    Public Property FechaInicio As Date
    Public Property idEmpresa As Integer
    ''' <summary>
    ''' Both collections pair with the ejercicioscontables navigation on asientos and on cuentas,
    ''' and both start as empty HashSets.
    ''' </summary>
    <InverseProperty("ejercicioscontables")> Public Overridable Property asientos As ICollection(Of asientos) = New HashSet(Of asientos)
    <InverseProperty("ejercicioscontables")> Public Overridable Property cuentas As ICollection(Of cuentas) = New HashSet(Of cuentas)
End Class
