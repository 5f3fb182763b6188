Partial Public Class regularizacion
    ''' <summary>
    ''' The class holds only its key. polizasagrario keeps a collection of these, linked by Entity
    ''' Framework convention.
    ''' </summary>
    <Key> Public Property idRegularizacion As Integer
End Class
