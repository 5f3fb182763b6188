Partial Public Class ramos
    <Key> Public Property idRamo As Integer
    Public Property Codigo As String
    ' Code and description, as lists show them.
    Public Property CodigoYDescripcion As String
        Get
            ' The value is built on each read. With Codigo "A1" and Descripcion "Autos" it gives
            ' "A1 - Autos". A Nothing part concatenates as empty, so a missing Descripcion leaves
            ' "A1 - ". The setter ignores its value.
            Return Codigo & " - " & Descripcion
        End Get
        Set(value As String)
        End Set
    End Property
    Public Property Descripcion As String
    ''' <summary>
    ''' Id is a separate nullable column, not the key; idRamo is the key.
    ''' </summary>
    Public Property Id As Integer?
    Public Property idFamilia As Integer?
    Public Property idFamiliaDGS As Integer?
    ''' <summary>
    ''' There are two links into enumeraciones: enumeraciones through idFamilia and enumeraciones1
    ''' through idFamiliaDGS. Both are optional.
    ''' </summary>
    <ForeignKey("idFamilia")> Public Overridable Property enumeraciones As enumeraciones
    <ForeignKey("idFamiliaDGS")> Public Overridable Property enumeraciones1 As enumeraciones
    ''' <summary>
    ''' Each collection is the inverse of the ramos navigation on its child type, and both start
    ''' empty.
    ''' </summary>
    <InverseProperty("ramos")> Public Overridable Property comisionescompanias As ICollection(Of comisionescompanias) = New HashSet(Of comisionescompanias)
    <InverseProperty("ramos")> Public Overridable Property documentosasolicitar As ICollection(Of documentosasolicitar) = New HashSet(Of documentosasolicitar)
End Class
