' Two WPF binding converters that turn a bound number into a Boolean through a late-bound
' comparison. `ConvertBack` returns the value unchanged.
Imports System.Globalization
Imports System.Windows.Data

Namespace Convertidores
Public Class MenorCeroConverter
    Implements IValueConverter

    Public Function Convert(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.Convert
        ' True for values below 30: 29 gives True, 30 gives False.
        Return value < 30
    End Function

    Public Function ConvertBack(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.ConvertBack
        Return value
    End Function
End Class

Public Class deduccionesMayorCero
    Implements IValueConverter

    Public Function Convert(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.Convert
        ' True only for values strictly greater than zero.
        Return value > 0
    End Function

    Public Function ConvertBack(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.ConvertBack
        Return value
    End Function
End Class
End Namespace
