' Loads stored report layouts, binds caller-supplied data and prints them, shows them in a docked
' viewer, or exports them to PDF. Every path decodes UTF-8 bytes to a string, writes it into a
' memory stream and builds the report with XtraReport.FromStream. It then tries to set a hidden
' "Fecha" parameter and ignores the failure when the layout has none. The two database-backed
' entry points show any exception in a message box. The byte-array and PDF paths let exceptions
' reach the caller.
Imports bdGestionSeltefen
Imports DevExpress.Utils.Extensions
Imports System.Text
Imports System.Windows

Public Class Informes
    Friend Shared Sub ImprimeXtraReport(bd As gestionseltefenEntities, idPlantilla As Integer, Datasource As Object)
        Try
            ' Zero means no template was chosen; throwing sends control to the catch, which shows
            ' this text to the user.
            If idPlantilla = 0 Then Throw New Exception("Seleccione primero la plantilla a imprimir")

            Dim xr As New DevExpress.XtraReports.UI.XtraReport

            ' OverwriteChanges makes the query refresh the plantillas entity from the database
            ' instead of keeping values already tracked by the context; First then throws if no
            ' row has this id, and that message is shown too.
            bd.plantillas.MergeOption = MergeOption.OverwriteChanges
            Dim ms As plantillas = bd.plantillas.First(Function(x) x.idPlantilla = idPlantilla)
            Dim s As String = Encoding.UTF8.GetString(ms.ficheros.Fichero)
            ' Disposing the writer at the end of the Using also closes the memory stream, so the
            ' report must be fully loaded inside this block.
            Using sw As New IO.StreamWriter(New IO.MemoryStream())
                sw.Write(s)
                sw.Flush()
                xr = DevExpress.XtraReports.UI.XtraReport.FromStream(sw.BaseStream, True)
            End Using

            Try
                ' First throws when the layout has no parameter named "Fecha"; the empty catch
                ' makes that parameter optional rather than an error.
                Dim parametroFecha = xr.Parameters.Cast(Of Object).Select(Function(p) DirectCast(p, DevExpress.XtraReports.Parameters.Parameter)).First(Function(p) p.Name = "Fecha")
                ' Here the date comes from the database server through AhoraMysql, while the
                ' byte-array and PDF paths use the local Today.
                parametroFecha.Value = bdGestionSeltefen.Utilidades.AhoraMysql(bd)
                parametroFecha.Visible = False
            Catch ex As Exception

            End Try

            xr.DataSource = Datasource

            ' Passing False means the print dialog is shown instead of sending straight to the
            ' default printer.
            ImprimeInforme(xr, False)
        Catch ex As Exception
            DevExpress.Xpf.Core.DXMessageBox.Show(ex.Message, "Atención", MessageBoxButton.OK, MessageBoxImage.Error)
        End Try

    End Sub

    Friend Shared Sub MuestraImpresos(bd As gestionseltefenEntities, idPlantilla As Integer, Datasource As Object, GrupoDocumentos As DevExpress.Xpf.Docking.DocumentGroup, dc As DevExpress.Xpf.Docking.DockController)
        Try
            If idPlantilla = 0 Then Throw New Exception("Seleccione primero la plantilla a imprimir")
            Dim xr As New DevExpress.XtraReports.UI.XtraReport

            bd.plantillas.MergeOption = MergeOption.OverwriteChanges
            Dim ms As plantillas = bd.plantillas.First(Function(x) x.idPlantilla = idPlantilla)
            Dim s As String = Encoding.UTF8.GetString(ms.ficheros.Fichero)
            Using sw As New IO.StreamWriter(New IO.MemoryStream())
                sw.Write(s)
                sw.Flush()
                xr = DevExpress.XtraReports.UI.XtraReport.FromStream(sw.BaseStream, True)
            End Using

            Try
                Dim parametroFecha = xr.Parameters.Cast(Of Object).Select(Function(p) DirectCast(p, DevExpress.XtraReports.Parameters.Parameter)).First(Function(p) p.Name = "Fecha")
                parametroFecha.Value = bdGestionSeltefen.Utilidades.AhoraMysql(bd)
                parametroFecha.Visible = False
            Catch ex As Exception

            End Try

            xr.DataSource = Datasource

            Dim pnl As New DevExpress.Xpf.Docking.DocumentPanel
            ' The panel caption is the template's Descripcion, so several open previews are told
            ' apart by template.
            pnl.Caption = ms.Descripcion

            Dim o As New tsWPF.ucVisualizadorInformes
            DirectCast(o.Visualizador, DevExpress.Xpf.DocumentViewer.DocumentViewerControl).DocumentSource = xr
            ' True lets the pages be built in the background while the viewer, already bound
            ' above, displays them.
            xr.CreateDocument(True)
            pnl.Content = o

            ' With ImmediatelyRemove, closing the panel removes it from the group instead of
            ' keeping it hidden, releasing the viewer and report.
            pnl.ClosingBehavior = DevExpress.Xpf.Docking.ClosingBehavior.ImmediatelyRemove

            GrupoDocumentos.Items.Add(pnl)
            dc.Activate(pnl)
        Catch ex As Exception
            DevExpress.Xpf.Core.DXMessageBox.Show(ex.Message, "Atención", MessageBoxButton.OK, MessageBoxImage.Error)
        End Try

    End Sub

    Friend Shared Sub ImprimeInforme(ByVal xr As DevExpress.XtraReports.UI.XtraReport, ByVal ImpresoraPredeterminada As Boolean)
        ' Every parameter is hidden so printing never asks the user for parameter values.
        For Each prm In xr.Parameters
            prm.Visible = False
        Next

        xr.ApplyLocalization("es-ES")

        ' True prints to the default printer with no dialog; False opens the print dialog first.
        If ImpresoraPredeterminada Then
            DevExpress.Xpf.Printing.PrintHelper.PrintDirect(xr)
        Else
            DevExpress.Xpf.Printing.PrintHelper.Print(xr)
        End If
    End Sub

    ''' <summary>
    ''' Unlike ImprimeXtraReport, this overload has no catch of its own, and it prints through
    ''' ReportPrintTool rather than the WPF PrintHelper.
    ''' </summary>
    Friend Shared Sub ImprimeInforme(pl() As Byte, ByVal ImpresoraPredeterminada As Boolean)

        Dim xr As DevExpress.XtraReports.UI.XtraReport

        Dim s As String = Encoding.UTF8.GetString(pl)
        Using sw As New IO.StreamWriter(New IO.MemoryStream())
            sw.Write(s)
            sw.Flush()
            xr = DevExpress.XtraReports.UI.XtraReport.FromStream(sw.BaseStream, True)
        End Using

        Try
            Dim parametroFecha = xr.Parameters.Cast(Of Object).Select(Function(p) DirectCast(p, DevExpress.XtraReports.Parameters.Parameter)).First(Function(p) p.Name = "Fecha")
            ' The local machine date is used here, not the database server time.
            parametroFecha.Value = Today
            parametroFecha.Visible = False
        Catch ex As Exception

        End Try

        For Each prm In xr.Parameters
            prm.Visible = False
        Next


        Using printTool As New DevExpress.XtraReports.UI.ReportPrintTool(xr, False)

            If ImpresoraPredeterminada Then
                printTool.Print()
            Else
                printTool.PrintDialog()
            End If
        End Using
    End Sub

    ''' <summary>
    ''' Takes the layout from the template's linked file and forwards to the XtraReport overload,
    ''' which binds the data and exports.
    ''' </summary>
    Public Shared Overloads Function GeneraPDF(pl As bdGestionSeltefen.plantillas, Datos As Object) As IO.MemoryStream
        Dim xr As DevExpress.XtraReports.UI.XtraReport
        Dim s As String = Encoding.UTF8.GetString(pl.ficheros.Fichero)
        Using sw As New IO.StreamWriter(New IO.MemoryStream())
            sw.Write(s)
            sw.Flush()
            xr = DevExpress.XtraReports.UI.XtraReport.FromStream(sw.BaseStream, True)
        End Using
        Try
            Dim parametroFecha = xr.Parameters.Cast(Of Object).Select(Function(p) DirectCast(p, DevExpress.XtraReports.Parameters.Parameter)).First(Function(p) p.Name = "Fecha")
            parametroFecha.Value = Today
            parametroFecha.Visible = False
        Catch ex As Exception

        End Try

        Return GeneraPDF(xr, Datos)
    End Function

    Public Shared Overloads Function GeneraPDF(pl() As Byte, Datos As Object) As IO.MemoryStream

        Dim xr As DevExpress.XtraReports.UI.XtraReport

        Dim s As String = Encoding.UTF8.GetString(pl)
        Using sw As New IO.StreamWriter(New IO.MemoryStream())
            sw.Write(s)
            sw.Flush()
            xr = DevExpress.XtraReports.UI.XtraReport.FromStream(sw.BaseStream, True)
        End Using

        Try
            Dim parametroFecha = xr.Parameters.Cast(Of Object).Select(Function(p) DirectCast(p, DevExpress.XtraReports.Parameters.Parameter)).First(Function(p) p.Name = "Fecha")
            parametroFecha.Value = Today
            parametroFecha.Visible = False
        Catch ex As Exception

        End Try

        Return GeneraPDF(xr, Datos)
    End Function

    ''' <summary>
    ''' All GeneraPDF overloads end here; the returned stream is new and owned by the caller.
    ''' </summary>
    Public Shared Overloads Function GeneraPDF(xr As DevExpress.XtraReports.UI.XtraReport, Datos As Object) As IO.MemoryStream
        Dim mw As New IO.MemoryStream
        For Each prm In xr.Parameters
            prm.Visible = False
        Next
        xr.DataSource = Datos
        ' False builds the document synchronously, so every page exists before ExportToPdf writes
        ' into the stream.
        xr.CreateDocument(False)
        xr.ExportToPdf(mw)
        Return mw
    End Function

End Class
