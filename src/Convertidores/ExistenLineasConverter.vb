' WPF binding converter that reports whether the bound collection has any elements.
Imports System.Globalization
Imports System.Windows.Data

Namespace Convertidores
Public Class ExistenLineasConverter
    Implements IValueConverter

    Public Function Convert(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.Convert
        ' Yields True only for a non-null sequence with at least one element. `Count` enumerates
        ' the whole sequence to get it.
        Dim xx = CType(value, IEnumerable(Of Object))
        Return xx IsNot Nothing AndAlso xx.Count > 0
    End Function

    Public Function ConvertBack(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.ConvertBack
        Return value
    End Function
End Class
End Namespace
