Imports System.Data.Entity.Core.EntityClient

Partial Public Class gestionseltefenEntities
    ' New gestionseltefenEntities() (ProcesosYListados.CarteraAgenteYRepeticionCartas) opens the configured database, as NuevoContexto() does, with
    ' the model's container, which its queries name.
    Public Sub New()
        Me.New(CType(NuevoContexto().Connection, EntityConnection))
        DefaultContainerName = MetadataWorkspace.GetItems(Of Core.Metadata.Edm.EntityContainer)(Core.Metadata.Edm.DataSpace.CSpace).Single().Name
    End Sub
End Class
