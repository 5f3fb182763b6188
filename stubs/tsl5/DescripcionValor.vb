' Stand-in for tsl5.DescripcionValor: the (description, value) pairs that fill combo boxes from an enumeration.
Imports System.ComponentModel
Imports System.Reflection

Namespace tsl5
    Public Class DescripcionValor
        Public Property Descripcion As String
        Public Property Valor As Integer

        ' One pair per member: the DescriptionAttribute text, or the name with "_" read as a space; the value is the
        ' member's number, as the entity columns bound to these combos hold. Members listed in Excluir are left out.
        Public Shared Function EnumADescripcionValor(TipoEnum As Type, Optional Excluir As IEnumerable = Nothing) As List(Of DescripcionValor)
            Dim excluidos = If(Excluir Is Nothing, New List(Of Integer), Excluir.Cast(Of Object).Select(Function(x) Convert.ToInt32(x)).ToList())
            Dim lista As New List(Of DescripcionValor)
            For Each campo In TipoEnum.GetFields(BindingFlags.Public Or BindingFlags.Static)
                Dim valor = Convert.ToInt32(campo.GetValue(Nothing))
                If excluidos.Contains(valor) Then Continue For
                Dim atr = campo.GetCustomAttribute(Of DescriptionAttribute)()
                lista.Add(New DescripcionValor With {.Descripcion = If(atr IsNot Nothing, atr.Description, campo.Name.Replace("_", " ")), .Valor = valor})
            Next
            Return lista
        End Function

        Public Overrides Function ToString() As String
            Return Descripcion
        End Function
    End Class
End Namespace
