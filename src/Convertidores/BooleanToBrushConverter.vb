Imports System.Globalization
Imports System.Windows.Data
Imports System.Windows.Media

Namespace Convertidores
''' <summary>
''' True, or a value that is set and not a Boolean (a cancellation date), gives a brush of the
''' colour named by the parameter (e.g. "MediumOrchid"); anything else leaves the property unset.
''' </summary>
Public Class BooleanToBrushConverter
    Implements IValueConverter

    Public Function Convert(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.Convert
        If value IsNot Nothing AndAlso (TypeOf value IsNot Boolean OrElse CBool(value)) AndAlso parameter IsNot Nothing Then
            Return New BrushConverter().ConvertFromInvariantString(parameter.ToString())
        End If
        Return DependencyProperty.UnsetValue
    End Function

    Public Function ConvertBack(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.ConvertBack
        Throw New NotSupportedException()
    End Function
End Class
End Namespace
