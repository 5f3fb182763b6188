' Intercepts the report designer's save commands and stores the edited layout in the current
' template entity rather than on disk. HandleCommand sends SaveFile and SaveFileAs to Save, which
' serialises the layout, fills the template's file record and then hands persistence to the owning
' control's Guardar.
Imports System.IO
Imports bdGestionSeltefen
Imports DevExpress.XtraReports.UI
Imports DevExpress.XtraReports.UserDesigner
Imports tsWPF

Public Class SaveCommandHandler
    Implements ICommandHandler

    Private _Ap As tsUserControl
    Private _panel As XRDesignPanel
    Private _PlantillaActual As plantillas
    Private _bd As gestionseltefenEntities

    Public Sub New(ap As tsUserControl, PlantillaActual As plantillas, panel As XRDesignPanel, bd As gestionseltefenEntities)
        _panel = panel
        _Ap = ap
        _PlantillaActual = PlantillaActual
        _bd = bd
    End Sub

    Public Sub HandleCommand(ByVal command As ReportCommand, ByVal args() As Object) Implements ICommandHandler.HandleCommand
        If command = ReportCommand.SaveFile Or command = ReportCommand.SaveFileAs Then
            Save()
        End If

    End Sub

    Private Sub Save()
        ' Nothing is saved unless the report's Tag equals the template description, so a report
        ' whose Tag differs is left untouched.
        If _panel.Report.Tag = _PlantillaActual.Descripcion Then
            Dim ms As New MemoryStream
            _panel.Report.SaveLayout(ms)
            _panel.ReportState = ReportState.Saved
            Dim ext As String

            If Not _PlantillaActual.idFichero.HasValue Then
                ' A template with no file yet gets a new file record typed by the TIPFIC.PLANTILLA
                ' enumeration; First throws if that row is missing.
                Dim idTipoFich As Integer = _bd.enumeraciones.Where(Function(x) x.Codigo = "TIPFIC.PLANTILLA").First.idEnumeracion
                _PlantillaActual.ficheros = New ficheros With {.idTipo = idTipoFich}
            End If

            ' A group code starting with GRUPLA.AV- gives .repx and any other gives .docx, so
            ' template 15 in such a group is named 15.repx.
            If _PlantillaActual.enumeraciones.Codigo.StartsWith("GRUPLA.AV-") Then
                ext = ".repx"
            Else
                ext = ".docx"
            End If

            _PlantillaActual.ficheros.Fichero = ms.ToArray
            _PlantillaActual.Plantilla = _PlantillaActual.ficheros.Fichero
            _PlantillaActual.ficheros.Fecha = Now
            _PlantillaActual.ficheros.Descripcion = _PlantillaActual.Descripcion
            _PlantillaActual.ficheros.NombreFichero = _PlantillaActual.idPlantilla.ToString & ext

            ' Only entity fields are set above; writing them to the database is left to the host
            ' control.
            _Ap.Guardar(Nothing, Nothing, True, False, 0)
        End If
    End Sub

    Public Function CanHandleCommand(ByVal command As ReportCommand, ByRef useNextHandler As Boolean) As Boolean Implements ICommandHandler.CanHandleCommand
        ' Only SaveFile and SaveFileAs are taken over here; every other command, Preview included,
        ' goes to the next handler.
        useNextHandler = Not command = ReportCommand.SaveFile AndAlso Not command = ReportCommand.SaveFileAs

        Return Not useNextHandler
    End Function
End Class
