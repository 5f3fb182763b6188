Partial Public Class ramos
    <Key> Public Property idRamo As Integer
    Public Property Codigo As String
    Public Property CodigoYDescripcion As String
    Public Property Descripcion As String
    Public Property Id As Integer?
    Public Property idFamilia As Integer?
    Public Property idFamiliaDGS As Integer?
    <ForeignKey("idFamilia")> Public Overridable Property enumeraciones As enumeraciones
    <ForeignKey("idFamiliaDGS")> Public Overridable Property enumeraciones1 As enumeraciones
    <InverseProperty("ramos")> Public Overridable Property comisionescompanias As ICollection(Of comisionescompanias) = New HashSet(Of comisionescompanias)
    <InverseProperty("ramos")> Public Overridable Property documentosasolicitar As ICollection(Of documentosasolicitar) = New HashSet(Of documentosasolicitar)
End Class
