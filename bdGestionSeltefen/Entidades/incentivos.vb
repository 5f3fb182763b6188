Partial Public Class incentivos
    <Key> Public Property idIncentivo As Integer
    Public Property cantidadInicioCNB As Decimal
    ''' <summary>
    ''' fechaFinCNB is nullable, so an incentive may have no end date; porcentaje is Double.
    ''' </summary>
    Public Property fechaFinCNB As Date?
    Public Property fechaInicioCNB As Date
    Public Property idCompania As Integer
    Public Property porcentaje As Double
End Class
