Imports System.Data.Entity.Core.EntityClient

Partial Public Class gestionseltefenEntities
    ' New gestionseltefenEntities() (ProcesosYListados.7) opens the configured database, as NuevoContexto() does.
    Public Sub New()
        Me.New(CType(NuevoContexto().Connection, EntityConnection))
    End Sub
End Class
