Imports bdGestionSeltefen
Imports bdGestionSeltefen.CombinacionCorrespondencia

' Reports and mail merges as the program renders them (its Informes.GeneraPDF, set as the data layer's Generador at
' start-up): a template from plantillas over the rows gives a PDF holding the template's name and the rows' values.
<Collection("BD")>
Public Class InformesTests
    Private ReadOnly sufijo As String = Guid.NewGuid().ToString("N").Substring(0, 8)

    Public Sub New(bd As BaseDatosPrueba)
        bdGestionSeltefen.Informes.Generador = AddressOf GestionSeltefen.Informes.GeneraPDF
    End Sub

    ' The PDF's text (its content streams are not compressed) and its number of pages.
    Private Shared Function Pdf(b As Byte()) As (Texto As String, Paginas As Integer)
        Using d = PdfSharp.Pdf.IO.PdfReader.Open(New IO.MemoryStream(b), PdfSharp.Pdf.IO.PdfDocumentOpenMode.Import)
            Return (Text.Encoding.GetEncoding(1252).GetString(b), d.PageCount)
        End Using
    End Function

    Private Function Recibos() As List(Of CombinacionCorrespondenciaRecibos)
        Return New List(Of CombinacionCorrespondenciaRecibos) From {
            New CombinacionCorrespondenciaRecibos With {.CodigoRecibo = "R1-" & sufijo, .Tomador = "Ana Pérez", .TotalRecibo = 12.5},
            New CombinacionCorrespondenciaRecibos With {.CodigoRecibo = "R2-" & sufijo, .Tomador = "Luis Gil", .TotalRecibo = 80}}
    End Function

    ' The insurer settlement payments and the refund transfers: the listing of payments the data layer renders from the template's code.
    <Fact>
    Public Sub Un_informe_de_plantilla_da_un_pdf_con_su_nombre_su_fecha_y_los_valores_de_cada_fila()
        Using bd = gestionseltefenEntities.NuevoContexto()
            Dim p As New plantillas With {.Codigo = "PAG." & sufijo, .Descripcion = "Pagos",
                .Plantilla = Text.Encoding.UTF8.GetBytes("Pagos de extornos " & sufijo & vbLf & "Parametro: Fecha")}
            bd.plantillas.AddObject(p)
            bd.SaveChanges()
            Dim r = Pdf(bdGestionSeltefen.Informes.GeneraPDF(bd, p.idPlantilla, Recibos()).ToArray)
            Assert.Contains("(Pagos de extornos " & sufijo & ")", r.Texto)
            Assert.Contains("(Fecha: " & Today.ToShortDateString() & ")", r.Texto)
            Assert.Contains("(CodigoRecibo: R1-" & sufijo & ")", r.Texto)
            Assert.Contains("(Tomador: Ana Pérez)", r.Texto)
            Assert.Contains("(TotalRecibo: " & 80.ToString() & ")", r.Texto)
        End Using
    End Sub

    ' The cross-selling and frmRecibos: the merged letters, one document for all rows or one per row (a page each here).
    <Fact>
    Public Sub La_combinacion_da_un_pdf_con_los_campos_de_cada_fila_en_uno_o_en_un_documento_por_fila()
        Dim carta = Text.Encoding.UTF8.GetBytes("Carta de recibos")
        Dim uno = Pdf(CombinacionCorrespondencia.Utilidades.FusionaPlantillaENPDF(carta, Recibos(), False))
        Dim porFila = Pdf(CombinacionCorrespondencia.Utilidades.FusionaPlantillaENPDF(carta, Recibos(), True))
        For Each r In {uno, porFila}
            Assert.Contains("(CodigoRecibo: R1-" & sufijo & ")", r.Texto)
            Assert.Contains("(Tomador: Luis Gil)", r.Texto)
        Next
        Assert.Equal({1, 2}, {uno.Paginas, porFila.Paginas})
    End Sub
End Class
