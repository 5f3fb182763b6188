Partial Public Class colectivos
    ''' <summary>
    ''' Only the key is declared for this entity.
    ''' </summary>
    <Key> Public Property idColectivo As Integer
End Class
