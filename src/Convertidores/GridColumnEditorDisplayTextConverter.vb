Imports System.Globalization
Imports System.Windows.Data

Namespace Convertidores
''' <summary>
''' Gives the display-text converter of a grid column's editor settings from the bound object:
''' the object itself when it is a converter, otherwise Nothing (the editor's own display text).
''' </summary>
Public Class GridColumnEditorDisplayTextConverter
    Implements IValueConverter

    Public Function Convert(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.Convert
        Return TryCast(value, IValueConverter)
    End Function

    Public Function ConvertBack(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.ConvertBack
        Throw New NotSupportedException()
    End Function
End Class
End Namespace
