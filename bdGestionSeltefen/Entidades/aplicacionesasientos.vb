Partial Public Class aplicacionesasientos
    <Key> Public Property idAplicacionAsiento As Integer
    ''' <summary>
    ''' Only idAsiento has a navigation; Tipo and idAplicacion are plain integers.
    ''' </summary>
    Public Property idAsiento As Integer
    Public Property Tipo As Integer
    Public Property idAplicacion As Integer
    <ForeignKey("idAsiento")> Public Overridable Property asientos As asientos
End Class
