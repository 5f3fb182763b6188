' Stand-in for tsZIP.zip: packs named files (name -> content) into one zip held in memory, through System.IO.Compression.
Imports System.IO
Imports System.IO.Compression

Namespace tsZIP
    Public Class zip
        Public Shared Function ComprimirArchivos(Archivos As Dictionary(Of String, Byte())) As Byte()
            Using ms As New MemoryStream()
                Using z As New ZipArchive(ms, ZipArchiveMode.Create, True)
                    For Each a In Archivos
                        Using s = z.CreateEntry(a.Key, CompressionLevel.Optimal).Open()
                            Dim datos = If(a.Value, New Byte() {})
                            s.Write(datos, 0, datos.Length)
                        End Using
                    Next
                End Using
                Return ms.ToArray()
            End Using
        End Function
    End Class
End Namespace
