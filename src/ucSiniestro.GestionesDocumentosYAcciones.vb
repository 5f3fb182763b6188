' Handles the claim form's management, document and action commands, built around two fields
' shared between handlers: gessin, the management row being edited, and doc, the document row in
' focus. Editing a management opens its stored letter in dxwEditor, or first builds the letter by
' mail-merging its type's template with the current claim. The editor's save callback,
' GuardarFichero, reads gessin again, so it relies on btEditar_Click having set that field before
' the dialog opened. Documents are loaded from disk into the focused or new row, or written to a
' random folder and opened with the shell. Closing and reopening a claim each add a management of
' a fixed type and set or clear FechaCierre, with a save before and after.
Imports bdGestionSeltefen
Imports tsWPF
Imports DevExpress.Xpf.Grid
Imports tsl5
Imports System.IO
Imports DevExpress.Xpf.Core
Imports DevExpress.XtraRichEdit.API.Native
Imports DevExpress.XtraRichEdit
Imports DevExpress.Xpf.RichEdit
Imports System.Data.Objects.DataClasses
Imports DevExpress.Xpf.Bars
Imports DevExpress.Xpf.Docking

Partial Public Class ucSiniestro
    Inherits tsWPF.tsUserControl

    Private Sub btEditar_Click(sender As Object, e As Windows.RoutedEventArgs)
        Try
            ' With no focused row the new-item row is read before committing; otherwise pending
            ' edits are committed first and then the focused row is read, so gessin ends up
            ' holding the row the user is on.
            If gcGestiones.View.FocusedRowHandle = DevExpress.Xpf.Grid.DataControlBase.InvalidRowHandle Then
                gessin = gcGestiones.GetRow(DevExpress.Xpf.Grid.DataControlBase.NewItemRowHandle)
                gcGestiones.View.CommitEditing()
            Else
                gcGestiones.View.CommitEditing()
                gessin = gcGestiones.GetFocusedRow
            End If

            ' A type is required because the letter template is taken from the management type.
            If gessin Is Nothing OrElse gessin.idTipo Is Nothing Then
                Throw New Exception("Primero debe escoger el tipo de gestión")
            End If


            ' Read-only mode follows the container's save button: it skips the save and opens the
            ' editor read-only. Otherwise the editor opens only when Guardar returns False.
            Dim SoloLectura As Boolean = Not ContenedorAplicacion.btGuardar.IsEnabled
            If SoloLectura OrElse Not Guardar(Nothing, Nothing, True, True, 0) Then
                Dim dxw As dxwEditor
                If gessin.idFichero Is Nothing Then
                    ' First throws if no type has this id, and the Catch below shows that error.
                    Dim tipo As tiposgestionsiniestros = (From x As tiposgestionsiniestros In bd.tiposgestionsiniestros Where x.idTipoGestionSiniestro = gessin.idTipo).First
                    Dim Editor As New RichEditControl
                    Dim ms As MemoryStream
                    ' Both the type's file link and its bytes must be present, or there is no
                    ' template to merge.
                    If Not tipo.idFichero Is Nothing AndAlso Not tipo.ficheros.Fichero Is Nothing Then
                        Editor.LoadDocument(New MemoryStream(tipo.ficheros.Fichero), DocumentFormat.OpenXml)
                    Else
                        Throw New Exception("Tipo de gestión de siniestros sin carta.")
                    End If

                    ' The data source is built from a one-item list, so the merged document has
                    ' its fields filled with this claim's data only.
                    Dim opciones As MailMergeOptions = Editor.CreateMailMergeOptions
                    Dim sin As siniestros = DataContext
                    Dim lista As New List(Of siniestros)
                    lista.Add(sin)
                    opciones.DataSource = CombinacionCorrespondencia.Utilidades.ObtieneCCSiniestros(lista)
                    ms = New MemoryStream
                    Editor.MailMerge(opciones, ms, DocumentFormat.OpenXml)
                    ' MailMerge leaves the stream at its end, so it is rewound; without this
                    ' dxwEditor would read from the end and get nothing.
                    ms.Seek(0, System.IO.SeekOrigin.Begin)
                    dxw = New dxwEditor(ms, DocumentFormat.OpenXml, DocumentFormat.OpenXml, AddressOf GuardarFichero, Nothing, SoloLectura)
                Else
                    ' A stored letter is opened as-is, without a new merge, so earlier edits are
                    ' kept.
                    Dim ms As New System.IO.MemoryStream(gessin.ficheros.Fichero)
                    dxw = New dxwEditor(ms, DocumentFormat.OpenXml, DocumentFormat.OpenXml, AddressOf GuardarFichero, Nothing, SoloLectura)
                End If

                dxw.ShowDialog()
            End If
        Catch ex As Exception
            DXMessageBox.Show(ex.Message, "Error")
        End Try

    End Sub

    ''' <summary>
    ''' Editor save callback. On the first save it creates the file record: its type is the
    ''' enumeration coded "TIPFIC.GESSIN", its name is built from the management id (id 57 gives
    ''' "gessin-57.odt") and its description from the type's Descripcion.
    ''' </summary>
    Private Sub GuardarFichero(ms As MemoryStream)


        If gessin.idFichero Is Nothing Then
            Dim s As siniestros = DataContext
            Dim idTipo As Integer = (From X As enumeraciones In bd.enumeraciones Where X.Codigo = "TIPFIC.GESSIN").First.idEnumeracion
            Dim DescFichero = (From X As tiposgestionsiniestros In bd.tiposgestionsiniestros Where X.idTipoGestionSiniestro = gessin.idTipo).First.Descripcion
            gessin.ficheros = New ficheros With {.idTipo = idTipo, .NombreFichero = "gessin-" & gessin.idGestionSiniestro & ".odt", .Descripcion = "Gestion siniestro " & DescFichero}
        End If

        gessin.ficheros.Fecha = Now

        ' ToArray copies the whole stream whatever its position, so the caller need not rewind it.
        gessin.ficheros.Fichero = ms.ToArray

        ' Saves the form again so the new bytes and date are stored.
        Guardar(Nothing, Nothing, True, False, 0)

    End Sub




    Private Sub tvGestiones_CellValueChanged(sender As Object, e As CellValueChangedEventArgs) Handles tvGestiones.CellValueChanged

    End Sub

    Private Sub tvGestiones_InitNewRow(sender As Object, e As InitNewRowEventArgs) Handles tvGestiones.InitNewRow
        ' Uses the database server's clock rather than the local one; tvGestiones_ValidateRow
        ' compares this date against the server date.
        Dim Hora As DateTime = bdGestionSeltefen.Utilidades.AhoraMysql(bd)
        gcGestiones.SetCellValue(e.RowHandle, "FechaIntroduccion", Hora)
    End Sub

    ''' <summary>
    ''' Nothing happens unless the row has both a name and bytes. The file gets a fresh random
    ''' folder, and invalid name characters are removed by splitting on them and joining the parts,
    ''' so "a:b.pdf" becomes "ab.pdf".
    ''' </summary>
    Private Sub VerDocumento(sender As Object, e As Windows.RoutedEventArgs)
        Try
            If gcDocumentos.View.FocusedRowHandle = DevExpress.Xpf.Grid.DataControlBase.InvalidRowHandle Then
                doc = gcDocumentos.GetRow(DevExpress.Xpf.Grid.DataControlBase.NewItemRowHandle)
                gcDocumentos.View.CommitEditing()
            Else
                gcDocumentos.View.CommitEditing()
                doc = gcDocumentos.GetFocusedRow
            End If

            If Not doc Is Nothing AndAlso Not doc.NombreFichero Is Nothing AndAlso Not doc.Fichero Is Nothing Then
                Dim archivo As String = tsl5.Utilidades.ObtieneDirectorioAleatorio & "\" & String.Concat(doc.NombreFichero.Split(Path.GetInvalidFileNameChars()))
                tsl5.Utilidades.ByteArrayAFichero(doc.Fichero, archivo, True)
                ' Opens the file with whatever program the shell associates with its extension.
                System.Diagnostics.Process.Start(archivo)
            End If
        Catch ex As Exception
            DXMessageBox.Show(ex.Message, "Error al abrir fichero")
        End Try

    End Sub

    Private Sub tvDocumentos_FocusedRowChanged(sender As Object, e As FocusedRowChangedEventArgs)
        ' Keeps doc matched to the focused row for the handlers that read it.
        doc = gcDocumentos.GetFocusedRow
    End Sub

    Private Sub Examinar(sender As Object, e As Windows.RoutedEventArgs) Handles btFichero.DefaultButtonClick
        Try
            Dim sin As siniestros
            sin = Me.DataContext
            ' Only users with Modificar permission can replace a document's file.
            If PermisosConcedidos.Modificar Then
                If gcDocumentos.View.FocusedRowHandle = DevExpress.Xpf.Grid.DataControlBase.InvalidRowHandle Then
                    doc = gcDocumentos.GetRow(DevExpress.Xpf.Grid.DataControlBase.NewItemRowHandle)
                    gcDocumentos.View.CommitEditing()
                Else
                    gcDocumentos.View.CommitEditing()
                    doc = gcDocumentos.GetFocusedRow
                End If

                Dim ofd As New Microsoft.Win32.OpenFileDialog

                If Not doc Is Nothing AndAlso ofd.ShowDialog = True Then
                    Dim bytes() As Byte = File.ReadAllBytes(ofd.FileName)
                    ' Comprobamos los nombres de los ficheros
                    doc.NombreFichero = Path.GetFileName(ofd.FileName)
                    ' Names over 100 characters have their stem shortened by Acortar to 100 minus
                    ' the extension length, and the extension is then appended again; for a
                    ' 120-character name ending in ".pdf" the stem limit is 96.
                    If doc.NombreFichero.Length > 100 Then
                        doc.NombreFichero = tsl5.Extensiones.StringExtensions.Acortar(Path.GetFileNameWithoutExtension(doc.NombreFichero), 100 - Path.GetExtension(doc.NombreFichero).Length) & Path.GetExtension(doc.NombreFichero)
                        doc.NombreFichero = String.Concat(doc.NombreFichero.Split(Path.GetInvalidFileNameChars()))
                    End If

                    doc.Fichero = bytes
                    ' The row is committed and refreshed so the grid shows the new name straight
                    ' away.
                    gcDocumentos.View.CommitEditing()
                    gcDocumentos.RefreshRow(gcDocumentos.View.FocusedRowHandle)
                End If

            End If
        Catch ex As Exception
        End Try


    End Sub

    Private Sub tvDocumentos_InitNewRow(sender As Object, e As InitNewRowEventArgs) Handles tvDocumentos.InitNewRow
        Dim Hora As DateTime = bdGestionSeltefen.Utilidades.AhoraMysql(bd)
        gcDocumentos.SetCellValue(e.RowHandle, "Fecha", Hora)
    End Sub

    Private Sub biVerPoliza_Click(sender As Object, e As Windows.RoutedEventArgs) Handles biVerPoliza.Click
        Dim sin As siniestros = DataContext
        ' The policy screen opens only when the claim is linked to a policy.
        If Not sin.idPoliza_Nulable Is Nothing Then
            Dim u As New ucPolizaSG(sin.idPoliza, Nothing, Nothing)
            AbrirAp(u, "")
        End If
    End Sub

    Private Sub ucSiniestro_Enlazar(Celda As DevExpress.Xpf.Grid.EditGridCellData, Defecto As Boolean) Handles Me.Enlazar

        ' Link cells open the policy or the receipt of gcRecibos' current item, chosen by the
        ' cell's column name.
        Select Case Celda.Column.FieldName.ToLower
            Case "idpoliza"
                Dim idPoliza As Integer = CType(gcRecibos.CurrentItem, recibos).idPoliza
                Dim u As New ucPolizaSG(idPoliza, Nothing, Nothing)
                AbrirAp(u, "")
            Case "numerorecibo"
                Dim idRecibo As Integer = CType(gcRecibos.CurrentItem, recibos).idRecibo
                AbrirAp(New ucRecibo(idRecibo, Nothing, Nothing), "")


        End Select
    End Sub

    Private Sub tvGestiones_ValidateRow(sender As Object, e As GridRowValidationEventArgs) Handles tvGestiones.ValidateRow
        Try
            Dim n As New Hashtable
            ' Clears this row's earlier errors first, keyed by grid object number and row handle;
            ' object 3, row 5 gives the prefix "TSGC-3:5:".
            ErroresValidacion.LimpiarErrores("TSGC-" & gcGestiones.PropiedadesTS.NumeroObjeto.ToString & ":" & e.RowHandle.ToString & ":")
            Dim sin As siniestros
            sin = Me.DataContext

            Dim gessin As gestionessiniestros = e.Row
            If Not gessin Is Nothing Then

                Dim Ahora As DateTime = bdGestionSeltefen.Utilidades.AhoraMysql(bd).Date
                ' Only managements entered on the current server date are checked, so older rows
                ' are not flagged again.
                If gessin.FechaIntroduccion.Date = Ahora AndAlso gessin.idTipo IsNot Nothing Then
                    ' An action addressed to the agent is flagged when the policy's agent has a
                    ' FechaBaja. The type is read by its id, as a row just typed in has no type
                    ' object until the save.
                    If ListaGestiones.First(Function(t) t.idTipoGestionSiniestro = gessin.idTipo.Value).enumeraciones.Codigo = "TGS-DEST.AGENTE" AndAlso Not sin.polizassg.agentes.FechaBaja Is Nothing Then
                        n.Add("AgenteDeBaja", "El agente está dado de baja")
                    End If
                End If

                ' Errors are attached to the row only when at least one was found.
                If n.Count > 0 Then
                    AgregaErroresTSGC(gcGestiones, n, e)
                End If
            End If
        Catch ex As Exception
            ErrorNoControladoAp(Me, ex)
            DXMessageBox.Show(ex.Message, "Error")
        End Try
    End Sub

    Private Sub ucSiniestro_EjecutarAccion(sender As Object, e As ItemClickEventArgs, idAccion As Integer) Handles Me.EjecutarAccion
        Dim sin As siniestros = DataContext

        Select Case idAccion
            Case 1  'Cerrar siniestro
                ' Closing a claim that already has FechaCierre only shows a notice.
                If Not sin.FechaCierre Is Nothing Then
                    DevExpress.Xpf.Core.DXMessageBox.Show("El siniestro ya está cerrado", "Atención")
                    Exit Sub
                End If

                ' Looked up before any save; First throws if no type has the code "FIN".
                Dim tg As tiposgestionsiniestros = (From x As tiposgestionsiniestros In bd.tiposgestionsiniestros Where x.Codigo = "FIN").First


                ' The form is saved first, and the closing management is added only when Guardar
                ' returns False.
                If Not Guardar(Nothing, Nothing, True, True, 0) Then
                    Dim Ahora As DateTime = bdGestionSeltefen.Utilidades.AhoraMysql(bd)
                    Dim gessin As New gestionessiniestros

                    With gessin
                        ' Both dates use the server time, and the creator is the signed-in user
                        ' from dsc.
                        .FechaIntroduccion = Ahora
                        .FechaRealizacionAccion = Ahora
                        .idTipo = tg.idTipoGestionSiniestro
                        .idUsuarioCreador = bdGestionSeltefen.Utilidades.dsc.idUsuario
                    End With

                    sin.gestionessiniestros.Add(gessin)
                    ' The closing date matches the management's timestamp exactly.
                    sin.FechaCierre = Ahora

                    Guardar(Nothing, Nothing, True, True, 0)
                End If

            ' Mirrors case 1: it requires a closed claim, adds a "REAPERTURA" management after the
            ' first save, clears FechaCierre and saves again.
            Case 2  'Reabrir siniestro
                If sin.FechaCierre Is Nothing Then
                    DevExpress.Xpf.Core.DXMessageBox.Show("El siniestro no está cerrado", "Atención")
                    Exit Sub
                End If

                If Not Guardar(Nothing, Nothing, True, True, 0) Then
                    Dim tg As tiposgestionsiniestros = (From x As tiposgestionsiniestros In bd.tiposgestionsiniestros Where x.Codigo = "REAPERTURA").First

                    Dim Ahora As DateTime = bdGestionSeltefen.Utilidades.AhoraMysql(bd)
                    Dim gessin As New gestionessiniestros

                    With gessin
                        .FechaIntroduccion = Ahora
                        .FechaRealizacionAccion = Ahora
                        .idTipo = tg.idTipoGestionSiniestro
                        .idUsuarioCreador = bdGestionSeltefen.Utilidades.dsc.idUsuario
                    End With

                    sin.gestionessiniestros.Add(gessin)
                    sin.FechaCierre = Nothing

                    Guardar(Nothing, Nothing, True, True, 0)
                End If

            Case 3 'Foto
                ' Takes an image of this control through ObtieneImagen, writes it to a random .jpg
                ' file and opens it with the shell.
                Dim f As String = tsl5.Utilidades.ObtieneFicheroAleatorio("jpg")
                File.WriteAllBytes(f, tsWPF.modExtensiones.ObtieneImagen(Me, 1, 100))
                System.Diagnostics.Process.Start(f)

        End Select
    End Sub

    Private Sub GcGestiones_CustomColumnDisplayText(sender As Object, e As DevExpress.Xpf.Grid.CustomColumnDisplayTextEventArgs) Handles gcGestiones.CustomColumnDisplayText
        Select Case e.Column.FieldName.ToLower
            Case "idtipo"
                ' The tipo column stores an id, which is shown as that type's DescripcionDetallada
                ' from ListaGestiones; a null id shows empty text, and an id not in the list makes
                ' First throw.
                Dim idTipoGestion As Integer? = e.Value
                If idTipoGestion.HasValue Then
                    Dim l As tiposgestionsiniestros = (From t As tiposgestionsiniestros In ListaGestiones Where t.idTipoGestionSiniestro = idTipoGestion).First
                    e.DisplayText = l.DescripcionDetallada
                Else
                    e.DisplayText = ""
                End If

        End Select
    End Sub

    Private Sub BeCIFTaller_DefaultButtonClick(sender As Object, e As Windows.RoutedEventArgs) Handles beCIFTaller.DefaultButtonClick
        Dim ent As New dxwEntidades(bd, True, False)
        Dim s As siniestros = Me.DataContext
        ' On accepting the picker, the validation error for this field is removed, and then the
        ' workshop entity, its id and the temporary CIF and company-name fields are all set from
        ' the chosen entity.
        If ent.ShowDialog Then
            ErroresValidacion.EliminaError("validando-" & CType(sender.parent.propiedadests, tsWPF.PropiedadesTS).NombreCampo)
            Dim ent2 As entidades = (From x As entidades In bd.entidades Where x.idEntidad = ent.idEntidad).First
            s.entidades1 = ent2
            s.idEntidadTaller = ent.idEntidad
            s.CifTallerTmp = ent2.CIF
            s.RazonSocialTallerTmp = ent2.RazonSocial
        End If
    End Sub

    Private Sub BtCancelarTaller_Click(sender As Object, e As Windows.RoutedEventArgs) Handles btCancelarTaller.Click
        Dim s As siniestros = DataContext
        ' Clears the workshop link, its id and the temporary CIF.
        s.entidades1 = Nothing
        s.idEntidadTaller = Nothing
        s.CifTallerTmp = ""
    End Sub

End Class
