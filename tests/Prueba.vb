Imports Xunit
Public Class PruebaTests
    <Fact>
    Public Sub Suma()
        Assert.Equal(2, 1 + 1)
    End Sub
End Class
