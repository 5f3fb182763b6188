Partial Public Class celdasinformescontables
    <Key> Public Property idCelda As Integer
    ''' <summary>
    ''' A cell is placed by Hoja and Fila as numbers and by Columna as text.
    ''' </summary>
    Public Property Columna As String
    Public Property Fila As Integer
    Public Property Hoja As Integer
    Public Property NombreCampo As String
    Public Property Observaciones As String
    ''' <summary>
    ''' The linked accounts start as an empty set.
    ''' </summary>
    Public Overridable Property cuentasceldasinformescontables As ICollection(Of cuentasceldasinformescontables) = New HashSet(Of cuentasceldasinformescontables)
End Class
