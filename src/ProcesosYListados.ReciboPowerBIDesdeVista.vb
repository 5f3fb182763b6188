Partial Public Class ProcesosYListados

  Partial Public Class ReciboPowerBI

    ' Copies every property that ve_recibos has under the same name; the rest stay unset.
    Public Sub New(cns As bdGestionSeltefen.ve_recibos)
      For Each pd In GetType(ReciboPowerBI).GetProperties
        Dim po = GetType(bdGestionSeltefen.ve_recibos).GetProperty(pd.Name)
        If po Is Nothing OrElse Not po.CanRead Then Continue For
        Dim v = po.GetValue(cns)
        If v IsNot Nothing Then pd.SetValue(Me, Convert.ChangeType(v, If(Nullable.GetUnderlyingType(pd.PropertyType), pd.PropertyType)))
      Next
      Año = FechaEfecto.Year
      Mes = FechaEfecto.Month
    End Sub

  End Class

End Class
