' On save, the postcode and town set on an agent, insurer or entity (CodigoPostalTmp, CodigoPoblacionTmp) reach its
' address, with the town's province. A new entity's address becomes its principal address (idDireccionPrincipal is
' required: an entity saved with none, as a claim's other party or garage without a street, gets an empty one); it leaves the entity's other addresses, a link that would need the entity saved before its address, and
' rejoins them once both are saved (EnlazaDireccionesPrincipales).
Partial Public Class gestionseltefenEntities
    Private ReadOnly DireccionesPrincipalesNuevas As New List(Of entidades)

    Private Sub PasaCodigosTmp(sender As Object, e As EventArgs) Handles MyBase.SavingChanges
        For Each f In ObjectStateManager.GetObjectStateEntries(EntityState.Added Or EntityState.Modified Or EntityState.Unchanged).Where(Function(x) Not x.IsRelationship).ToList()
            Dim a = TryCast(f.Entity, agentes), c = TryCast(f.Entity, companias), en = TryCast(f.Entity, entidades)
            If a IsNot Nothing AndAlso (a._CodigoPostalTmp IsNot Nothing OrElse a._CodigoPoblacionTmp IsNot Nothing) Then
                If a.direcciones Is Nothing Then a.direcciones = New direcciones
                AsignaCodigos(a.direcciones, a._CodigoPostalTmp, a._CodigoPoblacionTmp)
            ElseIf c IsNot Nothing AndAlso (c._CodigoPostalTmp IsNot Nothing OrElse c._CodigoPoblacionTmp IsNot Nothing) Then
                If c.direcciones Is Nothing Then c.direcciones = New direcciones
                AsignaCodigos(c.direcciones, c._CodigoPostalTmp, c._CodigoPoblacionTmp)
            ElseIf en IsNot Nothing Then
                If f.State = EntityState.Added AndAlso en.direcciones1 Is Nothing AndAlso en.idDireccionPrincipal = 0 Then en.direcciones1 = If(en.direcciones.FirstOrDefault(), New direcciones)
                If f.State = EntityState.Added AndAlso en.direcciones1 IsNot Nothing Then
                    en.direcciones.Remove(en.direcciones1)
                    DireccionesPrincipalesNuevas.Add(en)
                End If
                If en._CodigoPostalTmp IsNot Nothing OrElse en._CodigoPoblacionTmp IsNot Nothing Then
                    If en.direcciones1 Is Nothing Then en.direcciones1 = New direcciones
                    AsignaCodigos(en.direcciones1, en._CodigoPostalTmp, en._CodigoPoblacionTmp)
                End If
            End If
        Next
    End Sub

    Private Sub EnlazaDireccionesPrincipales()
        If DireccionesPrincipalesNuevas.Count = 0 Then Return
        For Each en In DireccionesPrincipalesNuevas
            en.direcciones1.idEntidad = en.idEntidad
        Next
        DireccionesPrincipalesNuevas.Clear()
        MyBase.SaveChanges(System.Data.Entity.Core.Objects.SaveOptions.DetectChangesBeforeSave Or System.Data.Entity.Core.Objects.SaveOptions.AcceptAllChangesAfterSave)
    End Sub

    Private Sub AsignaCodigos(d As direcciones, CodigoPostal As String, CodigoMunicipio As String)
        If CodigoPostal IsNot Nothing Then d.CodigoPostal = CodigoPostal
        If CodigoMunicipio IsNot Nothing AndAlso CodigoMunicipio <> d.CodigoMunicipio Then
            d.CodigoMunicipio = If(CodigoMunicipio = "", Nothing, CodigoMunicipio)
            d.CodigoProvincia = municipios.Where(Function(x) x.CodigoMunicipio = CodigoMunicipio).Select(Function(x) x.CodigoProvincia).FirstOrDefault()
        End If
    End Sub
End Class
