' Stand-in for TSpdfUtils.pdf: joins PDF documents into one file, through PDFsharp.
Imports System.IO
Imports PdfSharp.Pdf
Imports PdfSharp.Pdf.IO

Namespace TSpdfUtils
    Public Class pdf
        ' Appends every page of each document, in order, and saves the result as Fichero (replaced when Sobrescribir).
        ' CerrarDocumentos disposes the input streams; Titulos, when given, adds one bookmark per document at its first
        ' page; Comprimir compresses the content streams.
        Public Shared Sub UnePdfs(Documentos As Stream(), Fichero As String, Sobrescribir As Boolean, CerrarDocumentos As Boolean,
                                  Titulos As IList(Of String), Comprimir As Boolean)
            If Not Sobrescribir AndAlso File.Exists(Fichero) Then Throw New IOException($"El fichero {Fichero} ya existe")
            Using salida As New PdfDocument()
                salida.Options.CompressContentStreams = Comprimir
                For i = 0 To Documentos.Length - 1
                    Dim origen = Documentos(i)
                    If origen.CanSeek Then origen.Position = 0
                    Using entrada = PdfReader.Open(origen, PdfDocumentOpenMode.Import)
                        Dim primera As PdfPage = Nothing
                        For Each pagina As PdfPage In entrada.Pages
                            Dim p = salida.AddPage(pagina)
                            If primera Is Nothing Then primera = p
                        Next
                        If Titulos IsNot Nothing AndAlso i < Titulos.Count AndAlso primera IsNot Nothing Then salida.Outlines.Add(Titulos(i), primera)
                    End Using
                    If CerrarDocumentos Then origen.Dispose()
                Next
                salida.Save(Fichero)
            End Using
        End Sub
    End Class
End Namespace
