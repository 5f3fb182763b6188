' Lists, validates, copies, deletes and edits stored document templates, each of which belongs to
' a group enumeration. ObtieneBD creates the shared context bd. EstableceDCPrincipal then loads
' into bplas, the grid's BindingList, only the templates the user's permissions allow, and new
' grid rows reach the context through bplas_ListChanged. EditarPlantilla records the chosen
' template in PlantillaActual and uses the group's code to open a rich-text mail-merge editor, an
' Excel viewer or a report designer. The editors return their result as a stream to
' GuardarFichero, or in the designer to SaveCommandHandler, and GuardarFichero writes the bytes to
' both the template and its linked ficheros record.
Imports System.ComponentModel
Imports System.Windows
Imports tsWPF
Imports tsWPF.Comun
Imports DevExpress.Xpf.Core
Imports DevExpress.Xpf.Docking
Imports DevExpress.Xpf.LayoutControl
Imports DevExpress.Xpf.Ribbon
Imports DevExpress.Xpf.Bars
Imports bdGestionSeltefen
Imports DevExpress.Xpf.Editors
Imports DevExpress.Xpf.Navigation
Imports DevExpress.Xpf.Editors.Settings
Imports DevExpress.Mvvm.UI
Imports DevExpress.Xpf.Grid
Imports DevExpress.XtraReports.UserDesigner
Imports DevExpress.XtraReports.UI
Imports DevExpress.XtraRichEdit

Public Class ucPlantillas
    Inherits tsUserControl

    ''' <summary>
    ''' Context shared by every query and save in the control. It is Nothing until ObtieneBD runs,
    ''' so that call has to come before EstableceDCPrincipal, ObtienePermisos or any editing, all of
    ''' which dereference it.
    ''' </summary>
    Private bd As gestionseltefenEntities
    ''' <summary>
    ''' Template last opened by EditarPlantilla. GuardarFichero and the designer's
    ''' SaveCommandHandler act on whatever this holds, so it must be set before either runs.
    ''' </summary>
    Private PlantillaActual As plantillas

    ''' <summary>
    ''' Declared WithEvents so that when EstableceDCPrincipal assigns a new list, the Handles
    ''' clauses below move to the new instance.
    ''' </summary>
    WithEvents bplas As BindingList(Of plantillas)

    ''' <summary>
    ''' Fixed identifiers read by the tsUserControl base: record id and description "Plantillas",
    ''' and base table "plantillas".
    ''' </summary>
    Public Overrides ReadOnly Property idRegistroAplicacionActual() As String
        Get
            Return "Plantillas"
        End Get
    End Property

    Public Overrides ReadOnly Property DescripcionRegistro() As String
        Get
            Return "Plantillas"
        End Get
    End Property

    Public Overrides ReadOnly Property NombreTablaBase() As String
        Get
            Return "plantillas"
        End Get
    End Property

    ''' <summary>
    ''' Nothing to set here, because the combo sources are filled in EstableceDCPrincipal.
    ''' </summary>
    Public Overrides Sub EstableceDataContextSecundarios(Optional Background As Boolean = False)

    End Sub

    Public Overrides Sub EstableceTitulo()
        docpanel.Caption = "Plantillas"
    End Sub

    Public Overrides Sub Cargado()
        ' Hides the toolbar's new-record button and state item, so new templates are added through
        ' the grid's new-item row instead.
        ContenedorAplicacion.btNuevo.IsVisible = False
        ContenedorAplicacion.siEstado.IsVisible = False

        ' Appends a "Copiar Plantilla" entry to the grid's existing context menu, and that entry
        ' copies the current row through CopiarPlantilla.
        Dim mem As New System.Windows.Controls.MenuItem
        mem.Header = "Copiar Plantilla"
        AddHandler mem.Click, AddressOf CopiarPlantilla

        gc.ContextMenu.Items.Add(mem)

    End Sub

    ''' <summary>
    ''' Example: with groups A (id 3) and B (id 5), a user who may modify only B and lacks Modificar
    ''' on AP.ADMINISTRADOR gets idsGrupos = {5}, sees only B in the group combo, and sees only
    ''' templates whose idGrupo is 5.
    ''' </summary>
    Public Overrides Function EstableceDCPrincipal(Optional Background As Boolean = False, Optional FuerzaNuevo As Boolean = False, Optional Refrescar As Boolean = False) As Comun.EstadosAplicacion
        Try
            ' The AP.ADMINISTRADOR permission widens only the template list below. The group combo
            ' is filtered the same way for every user, administrators included.
            Dim permisosUsuario = Utilidades.ObtienePermisos(bd, "AP.ADMINISTRADOR", Utilidades.dsc.idUsuario)

            Dim grupos = (From e In bd.enumeraciones Where e.gruposenumeraciones.Grupo = "GRUPLA").ToList()
            Dim grupoPermitidos As New List(Of enumeraciones)
            Dim idsGrupos As New List(Of Integer)

            ' Each group's enumeration Codigo is also a permission key, and a group is kept only
            ' when the user holds Modificar on it.
            For Each gru In grupos

                Dim permisoGrupo = Utilidades.ObtienePermisos(bd, gru.Codigo, Utilidades.dsc.idUsuario)
                If permisoGrupo.Modificar Then
                    idsGrupos.Add(gru.idEnumeracion)
                    grupoPermitidos.Add(gru)
                End If

            Next

            cbGrupo.ItemsSource = grupoPermitidos
            cbPermiso.ItemsSource = bd.permisos.ToList()
            Dim plas As List(Of plantillas)

            If permisosUsuario.Modificar Then
                plas = bd.plantillas.ToList()
            Else
                ' Templates with no group (idGrupo Nothing) never match the id list, so
                ' non-administrators never see them.
                plas = bd.plantillas.Where(Function(x) idsGrupos.Contains(x.idGrupo)).ToList()
            End If

            gc.DataContext = bd

            ' Builds a new BindingList on each call. Wrapping an existing list raises no
            ' ItemAdded, so bplas_ListChanged does not add the loaded templates to the context
            ' again.
            bplas = New BindingList(Of plantillas)(plas)
            gc.ItemsSource = bplas
            ' Always returns Modificando, so the screen opens directly in edit mode.
            Return EstadosAplicacion.Modificando
        Catch ex As Exception
            Throw ex

        End Try
    End Function

    ''' <summary>
    ''' Each call replaces bd with a fresh context, so entities loaded through an earlier context
    ''' are no longer tracked by bd.
    ''' </summary>
    Public Overrides Function ObtieneBD() As Object
        bd = gestionseltefenEntities.NuevoContexto(False, False, True, Nothing, True, Nothing)
        Return bd
    End Function

    Public Overrides Function ObtienePermisos() As tsWPF.Permisos
        ' Screen-level rights come from the AP.PLANTILLAS key, which is separate from
        ' AP.ADMINISTRADOR, the key that widens the list.
        Return Utilidades.ObtienePermisos(bd, "AP.PLANTILLAS", Utilidades.dsc.idUsuario)
    End Function

    Private Sub gcGrupo_Validate(sender As Object, e As GridCellValidationEventArgs)
        ' Only a change from one existing group to another is questioned; a first assignment,
        ' where CellValue is Nothing, passes. Answering No marks the cell invalid, so the old
        ' group stays.
        If Not e.CellValue Is Nothing Then
            If e.Value <> e.CellValue Then
                If DXMessageBox.Show("Si cambia el grupo de la plantilla deberá crearla de nuevo. ¿Desea realmente Cambiarla?", "Atención", MessageBoxButton.YesNo) = Windows.MessageBoxResult.No Then
                    e.IsValid = False
                End If
            End If
        End If
    End Sub

    Private Sub tvPlantillas_InitNewRow(sender As Object, e As DevExpress.Xpf.Grid.InitNewRowEventArgs)
        ' New rows start with both Oculta and TipoListado set to False.
        gc.SetCellValue(e.RowHandle, "Oculta", False)
        gc.SetCellValue(e.RowHandle, "TipoListado", False)

    End Sub

    Private Sub btEditar_Click(sender As Object, e As RoutedEventArgs)
        Try

            Dim gr As plantillas

            ' For the new-item row, the object is read from that handle before CommitEditing,
            ' because committing moves the row out of the new-item position. Other rows commit
            ' first, so the focused object already carries the pending edits.
            If gc.View.FocusedRowHandle = GridControl.NewItemRowHandle Then
                gr = (gc.GetRow(GridControl.NewItemRowHandle))
                gc.View.CommitEditing()
            Else
                gc.View.CommitEditing()
                gr = (gc.GetFocusedRow())

            End If
            ' A group is required because EditarPlantilla chooses the editor from the group's
            ' code.
            If gr.idGrupo.HasValue Then

                EditarPlantilla(gr)
            Else
                DevExpress.Xpf.Core.DXMessageBox.Show("La columna Grupo de plantilla es obligatoria", "Atención", MessageBoxButton.OK, MessageBoxImage.Exclamation)

            End If
        Catch ex As Exception
            ' Errors are written to the debug output and shown to the user.
            Debug.Write(ex.Message)
            DXMessageBox.Show(ex.Message, "Error", MessageBoxButton.OK, MessageBoxImage.Error)
        End Try


    End Sub

    ''' <summary>
    ''' Opens the editor that matches the template's group. On success it leaves PlantillaActual
    ''' pointing at the edited template, which the save paths rely on.
    ''' </summary>
    Private Sub EditarPlantilla(Plantilla As plantillas)
        Dim docFormat As DevExpress.Spreadsheet.DocumentFormat


        Try

            ' A saved template (idPlantilla > 0) is fetched again from bd by key, while an unsaved
            ' one (id 0) is used exactly as the grid passed it.
            If Plantilla.idPlantilla > 0 Then
                Plantilla = (From X In bd.plantillas Where X.idPlantilla = Plantilla.idPlantilla).First()
            End If
            Me.PlantillaActual = Plantilla

            ' First throws when idGrupo matches no enumeration; the Catch at the end rethrows that
            ' error and btEditar_Click shows it.
            Dim plantillaTipo = (From x In bd.enumeraciones Where x.idEnumeracion = Plantilla.idGrupo).First().Codigo

            ' Each GRUPLA rich-text case below builds dxwEditor the same way: the stored bytes (or
            ' Nothing for a blank document), a callback that hands the saved stream to
            ' GuardarFichero, and the group's own CargarDatosMailMerge method. Only that last
            ' argument differs from case to case.
            Select Case plantillaTipo
                Case "GRUPLA.FACTURAAG"
                    Dim vent As dxwEditor
                    If Not Plantilla.Plantilla Is Nothing Then
                        vent = New dxwEditor(New IO.MemoryStream(Plantilla.Plantilla), Sub(ms As IO.MemoryStream) GuardarFichero(ms), AddressOf CargarDatosMailMergeFacturaAG, False)
                    Else
                        vent = New dxwEditor(Nothing, Sub(ms As IO.MemoryStream) GuardarFichero(ms), AddressOf CargarDatosMailMergeFacturaAG, False)
                    End If
                    vent.ShowDialog()
                Case "GRUPLA.POLIZASG"
                    Dim vent As dxwEditor
                    If Not Plantilla.Plantilla Is Nothing Then
                        vent = New dxwEditor(New IO.MemoryStream(Plantilla.Plantilla), Sub(ms As IO.MemoryStream) GuardarFichero(ms), AddressOf CargarDatosMailMergePOLIZASG, False)
                    Else
                        vent = New dxwEditor(Nothing, Sub(ms As IO.MemoryStream) GuardarFichero(ms), AddressOf CargarDatosMailMergePolizasG, False)
                    End If
                    vent.ShowDialog()
                Case "GRUPLA.VENCRU"
                    Dim vent As dxwEditor
                    If Not Plantilla.Plantilla Is Nothing Then
                        vent = New dxwEditor(New IO.MemoryStream(Plantilla.Plantilla), Sub(ms As IO.MemoryStream) GuardarFichero(ms), AddressOf CargarDatosMailMergeVENCRU, False)
                    Else
                        vent = New dxwEditor(Nothing, Sub(ms As IO.MemoryStream) GuardarFichero(ms), AddressOf CargarDatosMailMergeVENCRU, False)
                    End If
                    vent.ShowDialog()
                Case "GRUPLA.RECIBOS"
                    Dim vent As dxwEditor
                    If Not Plantilla.Plantilla Is Nothing Then
                        vent = New dxwEditor(New IO.MemoryStream(Plantilla.Plantilla), Sub(ms As IO.MemoryStream) GuardarFichero(ms), AddressOf CargarDatosMailMergeRECIBOS, False)
                    Else
                        vent = New dxwEditor(Nothing, Sub(ms As IO.MemoryStream) GuardarFichero(ms), AddressOf CargarDatosMailMergeRECIBOS, False)
                    End If
                    vent.ShowDialog()
                Case "GRUPLA.TRACTORESAXA"
                    Dim vent As dxwEditor
                    If Not Plantilla.Plantilla Is Nothing Then
                        vent = New dxwEditor(New IO.MemoryStream(Plantilla.Plantilla), Sub(ms As IO.MemoryStream) GuardarFichero(ms), AddressOf CargarDatosMailMergeTractoresAXA, False)
                    Else
                        vent = New dxwEditor(Nothing, Sub(ms As IO.MemoryStream) GuardarFichero(ms), AddressOf CargarDatosMailMergeTractoresAXA, False)
                    End If

                    vent.ShowDialog()
                Case "GRUPLA.RCSOCIOSCASER"
                    Dim vent As dxwEditor
                    If Not Plantilla.Plantilla Is Nothing Then
                        vent = New dxwEditor(New IO.MemoryStream(Plantilla.Plantilla), Sub(ms As IO.MemoryStream) GuardarFichero(ms), AddressOf CargarDatosMailMergeRCSociosCaser, False)
                    Else
                        vent = New dxwEditor(Nothing, Sub(ms As IO.MemoryStream) GuardarFichero(ms), AddressOf CargarDatosMailMergeRCSociosCaser, False)
                    End If

                    vent.ShowDialog()

                Case "GRUPLA.RCCOTOSCAZACASER"
                    Dim vent As dxwEditor
                    If Not Plantilla.Plantilla Is Nothing Then
                        vent = New dxwEditor(New IO.MemoryStream(Plantilla.Plantilla), Sub(ms As IO.MemoryStream) GuardarFichero(ms), AddressOf CargarDatosMailMergeRCCotosCazaCaser, False)
                    Else
                        vent = New dxwEditor(Nothing, Sub(ms As IO.MemoryStream) GuardarFichero(ms), AddressOf CargarDatosMailMergeRCCotosCazaCaser, False)
                    End If

                    vent.ShowDialog()

                Case "GRUPLA.TARIFICADORMAQUINARIA"
                    Dim vent As dxwEditor
                    If Not Plantilla.Plantilla Is Nothing Then
                        vent = New dxwEditor(New IO.MemoryStream(Plantilla.Plantilla), Sub(ms As IO.MemoryStream) GuardarFichero(ms), AddressOf CargarDatosMailMergeTarificadorMaquinaria, False)
                    Else
                        vent = New dxwEditor(Nothing, Sub(ms As IO.MemoryStream) GuardarFichero(ms), AddressOf CargarDatosMailMergeTarificadorMaquinaria, False)
                    End If

                    vent.ShowDialog()
                Case "GRUPLA.RCMAQUINARIAAGRICOLA"
                    Dim vent As dxwEditor
                    If Not Plantilla.Plantilla Is Nothing Then
                        vent = New dxwEditor(New IO.MemoryStream(Plantilla.Plantilla), Sub(ms As IO.MemoryStream) GuardarFichero(ms), AddressOf CargarDatosMailMergeRCMaquinariaAgricola, False)
                    Else
                        vent = New dxwEditor(Nothing, Sub(ms As IO.MemoryStream) GuardarFichero(ms), AddressOf CargarDatosMailMergeRCMaquinariaAgricola, False)
                    End If

                    vent.ShowDialog()
                Case "GRUPLA.RCPERROS"
                    Dim vent As dxwEditor
                    If Not Plantilla.Plantilla Is Nothing Then
                        vent = New dxwEditor(New IO.MemoryStream(Plantilla.Plantilla), Sub(ms As IO.MemoryStream) GuardarFichero(ms), AddressOf CargarDatosMailMergeRCPerros, False)
                    Else
                        vent = New dxwEditor(Nothing, Sub(ms As IO.MemoryStream) GuardarFichero(ms), AddressOf CargarDatosMailMergeRCPerros, False)
                    End If

                    vent.ShowDialog()
                Case "GRUPLA.PATINETES"
                    Dim vent As dxwEditor
                    If Not Plantilla.Plantilla Is Nothing Then
                        vent = New dxwEditor(New IO.MemoryStream(Plantilla.Plantilla), Sub(ms As IO.MemoryStream) GuardarFichero(ms), AddressOf CargarDatosMailMergePatinetes, False)
                    Else
                        vent = New dxwEditor(Nothing, Sub(ms As IO.MemoryStream) GuardarFichero(ms), AddressOf CargarDatosMailMergePatinetes, False)
                    End If

                    vent.ShowDialog()

                Case "GRUPLA.RCCABALLOS"
                    Dim vent As dxwEditor
                    If Not Plantilla.Plantilla Is Nothing Then
                        vent = New dxwEditor(New IO.MemoryStream(Plantilla.Plantilla), Sub(ms As IO.MemoryStream) GuardarFichero(ms), AddressOf CargarDatosMailMergeRCCaballos, False)
                    Else
                        vent = New dxwEditor(Nothing, Sub(ms As IO.MemoryStream) GuardarFichero(ms), AddressOf CargarDatosMailMergeRCCaballos, False)
                    End If

                    vent.ShowDialog()

                Case "GRUPLA.TRANSPORTESAXA"
                    Dim vent As dxwEditor
                    If Not Plantilla.Plantilla Is Nothing Then
                        vent = New dxwEditor(New IO.MemoryStream(Plantilla.Plantilla), Sub(ms As IO.MemoryStream) GuardarFichero(ms), AddressOf CargarDatosMailMergeTransportesAXA, False)
                    Else
                        vent = New dxwEditor(Nothing, Sub(ms As IO.MemoryStream) GuardarFichero(ms), AddressOf CargarDatosMailMergeTransportesAXA, False)
                    End If

                    vent.ShowDialog()
                Case "GRUPLA.ACCIDENTESINDAXA"
                    Dim vent As dxwEditor
                    If Not Plantilla.Plantilla Is Nothing Then
                        vent = New dxwEditor(New IO.MemoryStream(Plantilla.Plantilla), Sub(ms As IO.MemoryStream) GuardarFichero(ms), AddressOf CargarDatosMailMergeAccidentesIndividualesAXA, False)
                    Else
                        vent = New dxwEditor(Nothing, Sub(ms As IO.MemoryStream) GuardarFichero(ms), AddressOf CargarDatosMailMergeAccidentesIndividualesAXA, False)
                    End If

                    vent.ShowDialog()

                Case "GRUPLA.SALUDMAPFRE"
                    Dim vent As dxwEditor
                    If Not Plantilla.Plantilla Is Nothing Then
                        vent = New dxwEditor(New IO.MemoryStream(Plantilla.Plantilla), Sub(ms As IO.MemoryStream) GuardarFichero(ms), AddressOf CargarDatosMailMergeSaludMapfre, False)
                    Else
                        vent = New dxwEditor(Nothing, Sub(ms As IO.MemoryStream) GuardarFichero(ms), AddressOf CargarDatosMailMergeSaludMapfre, False)
                    End If

                    vent.ShowDialog()

                Case "GRUPLA.PRESUPUESTOTRACTORES"
                    Dim vent As dxwEditor
                    If Not Plantilla.Plantilla Is Nothing Then
                        vent = New dxwEditor(New IO.MemoryStream(Plantilla.Plantilla), Sub(ms As IO.MemoryStream) GuardarFichero(ms), AddressOf CargarDatosMailMergeTractoresRemolquesAxa, False)
                    Else
                        vent = New dxwEditor(Nothing, Sub(ms As IO.MemoryStream) GuardarFichero(ms), AddressOf CargarDatosMailMergeTractoresRemolquesAxa, False)
                    End If

                    vent.ShowDialog()
                Case "GRUPLA.RCSOCIOSZURICH"
                    Dim vent As dxwEditor
                    If Not Plantilla.Plantilla Is Nothing Then
                        vent = New dxwEditor(New IO.MemoryStream(Plantilla.Plantilla), Sub(ms As IO.MemoryStream) GuardarFichero(ms), AddressOf CargarDatosMailMergeRCSociosZurich, False)
                    Else
                        vent = New dxwEditor(Nothing, Sub(ms As IO.MemoryStream) GuardarFichero(ms), AddressOf CargarDatosMailMergeRCSociosZurich, False)
                    End If

                    vent.ShowDialog()

                Case "GRUPLA.CASETASRIEGOAXA"
                    Dim vent As dxwEditor
                    If Not Plantilla.Plantilla Is Nothing Then
                        vent = New dxwEditor(New IO.MemoryStream(Plantilla.Plantilla), Sub(ms As IO.MemoryStream) GuardarFichero(ms), AddressOf CargarDatosMailMergeCasetasRiegoAxa, False)
                    Else
                        vent = New dxwEditor(Nothing, Sub(ms As IO.MemoryStream) GuardarFichero(ms), AddressOf CargarDatosMailMergeCasetasRiegoAxa, False)
                    End If

                    vent.ShowDialog()

                Case "GRUPLA.TRACTORESEUROP"
                    Dim vent As dxwEditor
                    If Not Plantilla.Plantilla Is Nothing Then
                        vent = New dxwEditor(New IO.MemoryStream(Plantilla.Plantilla), Sub(ms As IO.MemoryStream) GuardarFichero(ms), AddressOf CargarDatosMailMergeTractoresEuropAssistance, False)
                    Else
                        vent = New dxwEditor(Nothing, Sub(ms As IO.MemoryStream) GuardarFichero(ms), AddressOf CargarDatosMailMergeTractoresEuropAssistance, False)
                    End If

                    vent.ShowDialog()

                ' All five TGS-DEST codes share CargarDatosMailMergeSiniestros. A stored document
                ' is opened and saved as OpenXml.
                Case "TGS-DEST.AGENTE", "TGS-DEST.CONTRARIO", "TGS-DEST.TOMADOR", "TGS-DEST.compania", "TGS-DEST.TALLER"
                    Dim vent As dxwEditor
                    If Not Plantilla.Plantilla Is Nothing Then
                        vent = New dxwEditor(New IO.MemoryStream(Plantilla.Plantilla), DevExpress.XtraRichEdit.DocumentFormat.OpenXml, DevExpress.XtraRichEdit.DocumentFormat.OpenXml, Sub(ms As IO.MemoryStream) GuardarFichero(ms), AddressOf CargarDatosMailMergeSiniestros, False)
                    Else

                        ' With no stored bytes, the editor starts from the document bundled in the
                        ' resources for that code. It reads that document as OpenDocument and
                        ' saves it as OpenXml, so from then on the template is stored as OpenXml.
                        Dim TipoDocumento As Byte()
                        Select Case plantillaTipo
                            Case "TGS-DEST.AGENTE"
                                TipoDocumento = My.Resources.agente
                            Case "TGS-DEST.CONTRARIO"
                                TipoDocumento = My.Resources.Contrario
                            Case "TGS-DEST.TOMADOR"
                                TipoDocumento = My.Resources.Tomador
                            Case "TGS-DEST.compania"
                                TipoDocumento = My.Resources.compania
                            Case "TGS-DEST.TALLER"
                                TipoDocumento = My.Resources.Taller
                            Case Else
                                ' This branch is not reachable, because the outer Case admits only
                                ' the five codes listed.
                                Throw New Exception("Tipo no soportado")
                        End Select

                        vent = New dxwEditor(New IO.MemoryStream(TipoDocumento), DevExpress.XtraRichEdit.DocumentFormat.OpenDocument, DevExpress.XtraRichEdit.DocumentFormat.OpenXml, Sub(ms As IO.MemoryStream) GuardarFichero(ms), AddressOf CargarDatosMailMergeSiniestros, False)
                    End If

                    vent.ShowDialog()

                ' For spreadsheet templates the group code fixes the format used both to open and
                ' to save; for example, GRUPLA.CSV opens and saves as Csv.
                Case "GRUPLA.XLS", "GRUPLA.XLSX", "GRUPLA.CSV"
                    Dim msExcel As IO.MemoryStream
                    Dim fogXls As tsWPF.VentanaVisorExcel

                    Select Case Me.PlantillaActual.enumeraciones.Codigo
                        Case "GRUPLA.XLS"
                            docFormat = DevExpress.Spreadsheet.DocumentFormat.Xls
                        Case "GRUPLA.XLSX"
                            docFormat = DevExpress.Spreadsheet.DocumentFormat.Xlsx
                        Case "GRUPLA.CSV"
                            docFormat = DevExpress.Spreadsheet.DocumentFormat.Csv

                        Case Else

                    End Select


                    ' Unlike the other branches, this one reads the content from the linked
                    ' ficheros record rather than from Plantilla.Plantilla. With no linked record,
                    ' the viewer opens empty.
                    If Plantilla.idFichero.HasValue AndAlso Plantilla.ficheros.Fichero IsNot Nothing Then
                        fogXls = New tsWPF.VentanaVisorExcel(New IO.MemoryStream(Plantilla.ficheros.Fichero), docFormat)
                    Else
                        fogXls = New tsWPF.VentanaVisorExcel(Nothing, Nothing)
                    End If

                    ' Only a True dialog result saves anything. The workbook is written in the
                    ' format chosen above and passed to GuardarFichero.
                    If fogXls.ShowDialog Then

                        msExcel = New IO.MemoryStream()

                        Dim libroExcel As DevExpress.Spreadsheet.IWorkbook = fogXls.SpreadsheetControl.Document

                        libroExcel.SaveDocument(msExcel, docFormat)
                        GuardarFichero(msExcel)

                    End If

                ' Any group code not listed above opens the report designer.
                Case Else

                    Dim xrd As XRDesignForm = New DevExpress.XtraReports.UserDesigner.XRDesignForm()
                    ' The controller is kept in the field so that mdiController_DesignPanelLoaded
                    ' can reach it. The handler is attached before OpenReport so that it runs for
                    ' this report's panel.
                    mdiController = xrd.DesignMdiController

                    AddHandler mdiController.DesignPanelLoaded, AddressOf Me.mdiController_DesignPanelLoaded
                    Dim rp2 As XtraReport
                    ' The inner Select has only a Case Else, so every template without stored
                    ' bytes starts as a blank XtraReport.
                    If Plantilla.Plantilla Is Nothing Then
                        Select Case Plantilla.enumeraciones.Codigo
                            Case Else
                                rp2 = New XtraReport
                        End Select
                    Else

                        ' The stored bytes are read as UTF-8 text and written back through a
                        ' StreamWriter into a memory stream, and the report layout is loaded from
                        ' that stream. The Using block closes the stream after loading.
                        Dim canon As String = System.Text.Encoding.UTF8.GetString(Plantilla.Plantilla)
                        Using mst As New IO.StreamWriter(New IO.MemoryStream)
                            mst.Write(canon)
                            mst.Flush()
                            rp2 = DevExpress.XtraReports.UI.XtraReport.FromStream(mst.BaseStream, True)
                        End Using

                    End If


                    ' The template description serves as both the report's display name and its
                    ' Tag inside the designer.
                    rp2.DisplayName = Plantilla.Descripcion
                    rp2.Tag = Plantilla.Descripcion

                    mdiController.OpenReport(rp2)


                    ' The designer is modal, and the form is disposed once it closes.
                    xrd.ShowDialog()
                    xrd.Dispose()


            End Select
        Catch ex As Exception
            ' Wraps the failure while keeping the original message and exception, so
            ' btEditar_Click can display it.
            Throw New Exception(ex.Message, ex)
        End Try
    End Sub

    ''' <summary>
    ''' Each CargarDatosMailMerge method sets as the merge data source an empty list of one row
    ''' class. The list carries that type to the editor but holds no records.
    ''' </summary>
    Private Sub CargarDatosMailMergeTractoresAXA(drte As DevExpress.Xpf.RichEdit.RichEditControl)
        drte.Options.MailMerge.DataSource = New List(Of bdGestionSeltefen.CombinacionCorrespondencia.CombinacionCorrespondenciaCertificadoTractores)
    End Sub

    Private Sub CargarDatosMailMergeRCSociosCaser(drte As DevExpress.Xpf.RichEdit.RichEditControl)
        drte.Options.MailMerge.DataSource = New List(Of bdGestionSeltefen.CombinacionCorrespondencia.CombinacionCorrespondenciaRCSociosCaser)
    End Sub

    Private Sub CargarDatosMailMergeRCCotosCazaCaser(drte As DevExpress.Xpf.RichEdit.RichEditControl)
        drte.Options.MailMerge.DataSource = New List(Of bdGestionSeltefen.CombinacionCorrespondencia.CombinacionCorrespondenciaRCCotosCazaCaser)
    End Sub

    Private Sub CargarDatosMailMergeTarificadorMaquinaria(drte As DevExpress.Xpf.RichEdit.RichEditControl)
        drte.Options.MailMerge.DataSource = New List(Of bdGestionSeltefen.CombinacionCorrespondencia.CombinacionCorrespondenciaTarificadorMaquinaria)
    End Sub
    Private Sub CargarDatosMailMergeRCMaquinariaAgricola(drte As DevExpress.Xpf.RichEdit.RichEditControl)
        drte.Options.MailMerge.DataSource = New List(Of bdGestionSeltefen.CombinacionCorrespondencia.CombinacionCorrespondenciaRCMaquinariaAgricola)
    End Sub

    Private Sub CargarDatosMailMergeRCPerros(drte As DevExpress.Xpf.RichEdit.RichEditControl)
        drte.Options.MailMerge.DataSource = New List(Of bdGestionSeltefen.CombinacionCorrespondencia.CombinacionCorrespondenciaRCPerros)
    End Sub

    Private Sub CargarDatosMailMergePatinetes(drte As DevExpress.Xpf.RichEdit.RichEditControl)
        drte.Options.MailMerge.DataSource = New List(Of bdGestionSeltefen.CombinacionCorrespondencia.CombinacionCorrespondenciaPatinetes)
    End Sub

    Private Sub CargarDatosMailMergeRCCaballos(drte As DevExpress.Xpf.RichEdit.RichEditControl)
        drte.Options.MailMerge.DataSource = New List(Of bdGestionSeltefen.CombinacionCorrespondencia.CombinacionCorrespondenciaRCCaballos)
    End Sub

    Private Sub CargarDatosMailMergeTransportesAXA(drte As DevExpress.Xpf.RichEdit.RichEditControl)
        drte.Options.MailMerge.DataSource = New List(Of bdGestionSeltefen.CombinacionCorrespondencia.CombinacionCorrespondenciaTransportesAXA)
    End Sub

    Private Sub CargarDatosMailMergeAccidentesIndividualesAXA(drte As DevExpress.Xpf.RichEdit.RichEditControl)
        drte.Options.MailMerge.DataSource = New List(Of bdGestionSeltefen.CombinacionCorrespondencia.CombinacionCorrespondenciaAccidentesIndividualesAXA)
    End Sub

    Private Sub CargarDatosMailMergeSaludMapfre(drte As DevExpress.Xpf.RichEdit.RichEditControl)
        drte.Options.MailMerge.DataSource = New List(Of bdGestionSeltefen.CombinacionCorrespondencia.CombinacionCorrespondenciaSaludMapfre)
    End Sub

    Private Sub CargarDatosMailMergeTractoresRemolquesAxa(drte As DevExpress.Xpf.RichEdit.RichEditControl)
        drte.Options.MailMerge.DataSource = New List(Of bdGestionSeltefen.CombinacionCorrespondencia.CombinacionCorrespondenciaPresupuestoTractores)
    End Sub

    Private Sub CargarDatosMailMergeRCSociosZurich(drte As DevExpress.Xpf.RichEdit.RichEditControl)
        drte.Options.MailMerge.DataSource = New List(Of bdGestionSeltefen.CombinacionCorrespondencia.CombinacionCorrespondenciaRCSociosZurich)
    End Sub

    Private Sub CargarDatosMailMergeCasetasRiegoAxa(drte As DevExpress.Xpf.RichEdit.RichEditControl)
        drte.Options.MailMerge.DataSource = New List(Of bdGestionSeltefen.CombinacionCorrespondencia.CombinacionCorrespondenciaCasetasRiegoAXA)
    End Sub
    Private Sub CargarDatosMailMergeTractoresEuropAssistance(drte As DevExpress.Xpf.RichEdit.RichEditControl)
        drte.Options.MailMerge.DataSource = New List(Of bdGestionSeltefen.CombinacionCorrespondencia.CombinacionCorrespondenciaTractoresEuropAssistance)
    End Sub

    Private Sub CargarDatosMailMergeFacturaAG(drte As DevExpress.Xpf.RichEdit.RichEditControl)
        drte.Options.MailMerge.DataSource = New List(Of bdGestionSeltefen.CombinacionCorrespondencia.CombinacionCorrespondenciaFacturaAG)
    End Sub
    Private Sub CargarDatosMailMergePOLIZASG(drte As DevExpress.Xpf.RichEdit.RichEditControl)
        drte.Options.MailMerge.DataSource = New List(Of bdGestionSeltefen.CombinacionCorrespondencia.CombinacionCorrespondenciaPolizasG)
    End Sub
    ''' <summary>
    ''' This group uses the entity class ve_entidades_venta_cruzada directly instead of a
    ''' CombinacionCorrespondencia class.
    ''' </summary>
    Private Sub CargarDatosMailMergeVENCRU(drte As DevExpress.Xpf.RichEdit.RichEditControl)
        drte.Options.MailMerge.DataSource = New List(Of bdGestionSeltefen.ve_entidades_venta_cruzada)
    End Sub

    Private Sub CargarDatosMailMergeRECIBOS(drte As DevExpress.Xpf.RichEdit.RichEditControl)
        drte.Options.MailMerge.DataSource = New List(Of bdGestionSeltefen.CombinacionCorrespondencia.CombinacionCorrespondenciaRecibos)
    End Sub
    Private Sub CargarDatosMailMergeSiniestros(drte As DevExpress.Xpf.RichEdit.RichEditControl)
        drte.Options.MailMerge.DataSource = New List(Of bdGestionSeltefen.CombinacionCorrespondencia.CombinacionCorrespondenciaSiniestros)
    End Sub

    ''' <summary>
    ''' Controller of the most recently opened report designer. EditarPlantilla replaces it each
    ''' time the designer branch runs.
    ''' </summary>
    Private mdiController As XRDesignMdiController

    ''' <summary>
    ''' Runs when the designer loads a panel. It registers a SaveCommandHandler built from this
    ''' control, PlantillaActual, the panel and bd, so saves from the designer go through that
    ''' handler, not GuardarFichero.
    ''' </summary>
    Private Sub mdiController_DesignPanelLoaded(ByVal sender As Object, ByVal e As DesignerLoadedEventArgs)
        Dim pnl As XRDesignPanel = DirectCast(sender, XRDesignPanel)
        mdiController.AddCommandHandler(New SaveCommandHandler(Me, PlantillaActual, pnl, bd))


    End Sub

    ''' <summary>
    ''' Stores an edited document. It runs the inherited Guardar first, then writes the stream's
    ''' bytes into the template's linked ficheros record, or into a new record when none is linked,
    ''' and saves.
    ''' </summary>
    Private Sub GuardarFichero(ms As IO.MemoryStream)
        Guardar(Nothing, Nothing, True, False, 0)

        Dim fic As ficheros
        Dim extension As String

        ' With no linked file, a new ficheros record of type TIPFIC.PLANTILLA is created;
        ' otherwise the linked record is loaded by key and overwritten.
        If Not Me.PlantillaActual.idFichero.HasValue Then
            Dim formatoPlantilla = bd.enumeraciones.Where(Function(x) x.Codigo = "TIPFIC.PLANTILLA").First.idEnumeracion
            fic = New ficheros With {.idTipo = formatoPlantilla}
        Else
            fic = bd.ficheros.Where(Function(x) x.idFichero = Me.PlantillaActual.idFichero).First
        End If
        ' Example: template 42 in a group whose code starts with "GRUPLA.AV-" gets the file name
        ' "42.repx"; in any other group it gets "42.docx".
        If Me.PlantillaActual.enumeraciones.Codigo.StartsWith("GRUPLA.AV-") Then
            extension = ".repx"

        Else

            extension = ".docx"

        End If

        ' The same byte array goes to both the file record and the template's Plantilla, which
        ' EditarPlantilla reads on the next edit.
        fic.Fichero = ms.ToArray()
        Me.PlantillaActual.Plantilla = fic.Fichero

        fic.Fecha = Now
        fic.Descripcion = Me.PlantillaActual.Descripcion
        fic.NombreFichero = Me.PlantillaActual.idPlantilla.ToString & extension

        ' The first save stores the file and template bytes. The template is then linked to the
        ' file record, and the second save below stores that link along with any permission taken
        ' from the group.
        bd.GuardarCambios()
        Me.PlantillaActual.idFichero = fic.idFichero
        Me.PlantillaActual.ficheros = fic

        ' A template with no permission takes its group's ValorNumerico4, when that names one.
        If Not Me.PlantillaActual.idPermiso.HasValue Then
            Dim plantillaGrupo = (From x In bd.enumeraciones Where x.idEnumeracion = PlantillaActual.idGrupo).First
            If plantillaGrupo.ValorNumerico4 > 0 Then Me.PlantillaActual.idPermiso = plantillaGrupo.ValorNumerico4

        End If

        bd.GuardarCambios()

    End Sub

    ''' <summary>
    ''' Creates a new template from the grid's current row with a unique description, duplicates its
    ''' stored file when it has one, saves, and reloads the grid.
    ''' </summary>
    Private Sub CopiarPlantilla(ByVal sender As Object, ByVal e As RoutedEventArgs)

        Dim plantillaACopiar As plantillas = gc.CurrentItem
        Dim pl As New plantillas

        ' Example: copying "Carta" when "Copia 1 Carta" already exists first tries "Copia 1
        ' Carta", finds it taken, and settles on "Copia 2 Carta". Each attempt loads every
        ' template from bd.
        Dim numeroCopia As Integer = 1
        Do
            pl.Descripcion = "Copia " & numeroCopia.ToString & " " & plantillaACopiar.Descripcion
            numeroCopia += 1
        Loop While bd.plantillas.ToList().Any(Function(x) x.Descripcion = pl.Descripcion)

        ' Group, notes, both flags and permission are copied. Codigo is not copied, so the copy
        ' cannot repeat the source's code.
        pl.idGrupo = plantillaACopiar.idGrupo
        pl.Observaciones = plantillaACopiar.Observaciones
        pl.Oculta = plantillaACopiar.Oculta
        pl.TipoListado = plantillaACopiar.TipoListado
        pl.idPermiso = plantillaACopiar.idPermiso

        ' The copy is saved before its file is built, so that pl.idPlantilla holds the key
        ' assigned on save when NombreFichero is formed below.
        bd.plantillas.AddObject(pl)
        bd.GuardarCambios()
        Dim formatoPlantilla = bd.enumeraciones.Where(Function(x) x.Codigo = "TIPFIC.PLANTILLA").First.idEnumeracion

        If plantillaACopiar.ficheros IsNot Nothing Then
        ' The new file record shares the source's bytes, takes the copy's description, and is
        ' named from the copy's id using the same .repx/.docx rule as GuardarFichero.
        pl.ficheros = New ficheros With {.idTipo = formatoPlantilla}

        Dim extension As String

        If plantillaACopiar.enumeraciones.Codigo.StartsWith("GRUPLA.AV-") Then
            extension = ".repx"

        Else

            extension = ".docx"

        End If

        ' The file is copied only when the source template has a stored file.
        pl.ficheros.Fichero = plantillaACopiar.ficheros.Fichero
        pl.ficheros.Fecha = Now
        pl.ficheros.Descripcion = pl.Descripcion


        pl.ficheros.NombreFichero = pl.idPlantilla.ToString & extension
        End If
        bd.GuardarCambios()
        ' Reloading rebuilds bplas from bd, so the new copy appears in the grid.
        EstableceDCPrincipal(False)
    End Sub

    Private Sub bplas_AddingNew(sender As Object, e As System.ComponentModel.AddingNewEventArgs) Handles bplas.AddingNew

    End Sub

    ''' <summary>
    ''' Every item the grid adds to bplas is added to the context, so the next save inserts it.
    ''' Removals are not mirrored here; gc_AntesEliminar deletes from the context itself.
    ''' </summary>
    Private Sub bplas_ListChanged(sender As Object, e As System.ComponentModel.ListChangedEventArgs) Handles bplas.ListChanged
        If e.ListChangedType = System.ComponentModel.ListChangedType.ItemAdded Then
            bd.plantillas.AddObject(bplas(e.NewIndex))

        End If
    End Sub


    ''' <summary>
    ''' Rejects a row whose Descripcion, or whose non-empty Codigo, is already used by another
    ''' template, either in the bound list or in the database.
    ''' </summary>
    Private Sub tvPlantillas_ValidateRow(sender As Object, e As GridRowValidationEventArgs) Handles tvPlantillas.ValidateRow
        Dim gr As plantillas

        ' The previous duplicate error is removed first, so a row that is now valid leaves no
        ' stale error behind.
        ErroresValidacion.EliminaError("DatosDuplicados")


        If Me.tvPlantillas.FocusedRowHandle = GridControl.NewItemRowHandle Then
            gr = (Me.gc.GetRow(GridControl.NewItemRowHandle))

        Else
            gr = (gc.CurrentItem)

        End If
        ' For a new row, at most one match in bplas is allowed, which covers the row itself; two
        ' new rows both named "Carta" fail. Otherwise the stored templates are searched for the
        ' same value.
        If gr.idPlantilla = 0 Then
            If Me.bplas.Where(Function(x) x.Descripcion = gr.Descripcion).Count <= 1 Then
                If bd.plantillas.Any(Function(x) x.Descripcion = gr.Descripcion) Then e.IsValid = False

            Else
                e.IsValid = False

            End If

            ' A Codigo that is Nothing or empty skips the code check, so any number of templates
            ' may have no code.
            If gr.Codigo IsNot Nothing AndAlso gr.Codigo <> "" Then
                If Me.bplas.Where(Function(x) x.Codigo = gr.Codigo).Count <= 1 Then
                    If bd.plantillas.Any(Function(x) x.Codigo = gr.Codigo) Then e.IsValid = False
                Else
                    e.IsValid = False

                End If


            End If


        Else
            ' For a saved row, the description is checked only against other stored templates,
            ' with its own id excluded. The code is checked against bplas and against stored rows
            ' other than itself.
            If bd.plantillas.Any(Function(x) x.idPlantilla <> gr.idPlantilla And x.Descripcion = gr.Descripcion) Then e.IsValid = False
            If gr.Codigo IsNot Nothing AndAlso gr.Codigo <> "" Then
                If Me.bplas.Where(Function(x) x.Codigo = gr.Codigo).Count <= 1 Then
                    If bd.plantillas.Any(Function(x) x.idPlantilla <> gr.idPlantilla And x.Codigo = gr.Codigo) Then e.IsValid = False
                Else
                    e.IsValid = False

                End If


            End If

        End If

        ' The same message covers both descriptions and codes. It is registered under the key
        ' DatosDuplicados, which is cleared at the start of the next validation.
        If Not e.IsValid Then
            e.SetError("Nombre de Plantilla  o Codigo ya utilizado")
            Dim errv As New ErrorValidacion("DatosDuplicados", gc, "Nombre de Plantilla  o Codigo ya utilizado", Nothing, DevExpress.XtraEditors.DXErrorProvider.ErrorType.Critical)
            Me.ErroresValidacion.AgregaError(errv, Nothing)

        End If


    End Sub

    Private Sub gc_AntesEliminar(gc As tsGridControl, ByRef Cancelar As Boolean) Handles gc.AntesEliminar

        ' When the user confirms, the row is deleted from the context and the list and saved at
        ' once. Cancelar is True either way, so the grid deletes nothing itself (an answer No keeps the template).
        If DXMessageBox.Show("¿Está seguro de querer eliminar la plantilla?", "Atención", MessageBoxButton.YesNo) = Windows.MessageBoxResult.Yes Then
            ' Removing the item from bplas raises ItemDeleted, which bplas_ListChanged ignores, so
            ' this DeleteObject is the only deletion from the context. It is saved at once through
            ' SaveChanges.
            bd.plantillas.DeleteObject(gc.CurrentItem)
            bplas.Remove(gc.CurrentItem)
            bd.SaveChanges()
        End If
        Cancelar = True

    End Sub
End Class
