Partial Public Class subagentes
    Public Shared ReadOnly Property ListaSubAgentes As List(Of subagentes)
        Get
            ' Every read queries a new context, disposed on return, so nothing is cached between
            ' reads.
            Using bd = gestionseltefenEntities.NuevoContexto()
                Return bd.subagentes.OrderBy(Function(x) x.Codigo).ToList()
            End Using
        End Get
    End Property
End Class
