' WPF binding converter between raw image bytes and a frozen `BitmapImage`.
Imports System.Globalization
Imports System.IO
Imports System.Windows.Data
Imports System.Windows.Media.Imaging

Namespace Convertidores

    ''' <summary>
    ''' Converter: ByteArray <-> BitmapImage (WPF)
    ''' </summary>
    Public Class ImagenConverter
        Implements IValueConverter

        Public Function Convert(value As Object, targetType As System.Type, parameter As Object,
                                culture As CultureInfo) As Object Implements IValueConverter.Convert
            Try
                If value Is Nothing Then Return Nothing
                Dim Dt = CType(value, Byte())
                Dim ms = New MemoryStream(Dt)
                Dim ImagenOut = New BitmapImage()
                ' `OnLoad` makes the decoder read the whole stream during `EndInit`, which is why
                ' the stream can be closed right after. `Freeze` makes the image read-only and
                ' usable from other threads.
                With ImagenOut
                    .BeginInit()
                    .StreamSource = ms
                    .CacheOption = BitmapCacheOption.OnLoad
                    .EndInit()
                    .Freeze()
                End With
                ms.Close()
                ms.Dispose()
                Return ImagenOut
            Catch ex As Exception
                ' Any decoding or cast failure shows as no image rather than a binding error.
                Return Nothing
            End Try
        End Function

        Public Function ConvertBack(value As Object, targetType As System.Type, parameter As Object,
                                    culture As CultureInfo) As Object Implements IValueConverter.ConvertBack
            Try
                ' Recovers the bytes only when the bitmap's `StreamSource` is a `MemoryStream`, as
                ' created by `Convert`. `ToArray` still works after that stream has been closed.
                If value Is Nothing Then Return Nothing
                Dim Bs = CType(value, BitmapImage)
                Dim s = CType(Bs.StreamSource, MemoryStream)
                Return s.ToArray()
            Catch ex As Exception
                Throw New Exception(ex.Message, ex)
            End Try
        End Function
    End Class
End Namespace
