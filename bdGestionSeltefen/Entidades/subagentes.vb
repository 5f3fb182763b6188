Partial Public Class subagentes
    <Key> Public Property idSubagente As Integer
    Public Property Codigo As String
    Public Property codigoUsuarioAvant2 As String
    Public Property Email As String
    Public Property FechaBaja As Date?
    ''' <summary>
    ''' CambiaCarteraAgente gathers the old agent's sub-agents by this column and clears them from
    ''' the policies and receipts it moves.
    ''' </summary>
    Public Property idAgente As Integer
    Public Property idSuborganizacion As Integer?
    Public Property Nombre As String
    Public Property Telefono As String
End Class
