' Report record of ucDifSuplPol: one supplement and what changed against the previous one.
Public Class DifPolSup
    Public Property NumPoliza As String
    Public Property NumSuplemento As String
    Public Property NumPropuesta As String
    Public Property Compania As String
    Public Property Ramo As String
    Public Property Matricula As String
    Public Property TomadorActual As String
    Public Property Aclaracion1 As String
    Public Property ModEnPoliza As List(Of Modificacion)
    Public Property ModEnAsegurados As List(Of Modificacion)
End Class
