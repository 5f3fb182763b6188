' Stand-in for tsl5.Ficheros (a namespace here, so it does not clash with the entity bdGestionSeltefen.ficheros).
Imports System.IO

Namespace tsl5.Ficheros
    Public Module FuncionesFicheros
        ' Deletes the directory, or with SoloContenido only what it holds (the start-up clean-up of the temporary folder,
        ' which the program goes on using). Files still open elsewhere are left in place.
        Public Sub EliminaDirectorio(Directorio As String, SoloContenido As Boolean)
            If Not Directory.Exists(Directorio) Then Return
            For Each f In Directory.GetFiles(Directorio)
                Try
                    File.SetAttributes(f, FileAttributes.Normal)
                    File.Delete(f)
                Catch ex As IOException
                Catch ex As UnauthorizedAccessException
                End Try
            Next
            For Each d In Directory.GetDirectories(Directorio)
                EliminaDirectorio(d, False)
            Next
            If Not SoloContenido Then
                Try
                    Directory.Delete(Directorio, False)
                Catch ex As IOException
                Catch ex As UnauthorizedAccessException
                End Try
            End If
        End Sub
    End Module
End Namespace
