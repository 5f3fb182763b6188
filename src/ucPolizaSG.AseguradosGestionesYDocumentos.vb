' Handles the insured, management-record and document grids of the policy control, plus the
' sub-agent picker. Insured parties are chosen or created in dialogs, checked against the holder's
' CIF and the links already in ra.entidadespolizas, and then the grid is rebound to a new filtered
' list. Each document row owns a ficheros record. Examinar loads a disk file into it and stamps
' server dates and the current dsc user. VerDocumento writes it out and opens it, and
' CancelarDocumento deletes it from the bd context. No handler here saves; all changes stay in bd
' and ra.
Imports System.Data.Objects.DataClasses
Imports System.IO
Imports System.Windows
Imports System.Windows.Controls.Primitives
Imports bdGestionSeltefen
Imports bdGestionSeltefen.Utilidades
Imports DevExpress.Xpf.Grid
Imports tsl5
Imports tsWPF

Partial Public Class ucPolizaSG
    Inherits tsWPF.tsUserControl

    ''' <summary>
    ''' Creates an entity through the ucEntidad dialog and, after it is confirmed, reads it back
    ''' from bd by ucEnt._idEntidad. First throws if that id is not found.
    ''' </summary>
    Private Sub btNuevoAsegurado_ItemClick(sender As Object, e As DevExpress.Xpf.Bars.ItemClickEventArgs)

        Dim ucEnt As New ucEntidad(Nothing)

        Dim ventana As dxwGenerica = FuncionesDinamicas.AbrirVentanaAP(Me, ucEnt)

        If ventana.ShowDialog Then
            Dim entidad = bd.entidades.First(Function(x) x.idEntidad = ucEnt._idEntidad)

            ' ra.CifTomadorTmp holds the holder's CIF, so a matching CIF means this person is
            ' already on the policy as holder.
            If entidad.CIF = ra.CifTomadorTmp Then
                DevExpress.Xpf.Core.DXMessageBox.Show("El Asegurado que intenta agregar ya es el tomador", "Atención")
                Exit Sub
            End If

            If ra.entidadespolizas.Any(Function(x) x.entidades.idEntidad = entidad.idEntidad) Then
                DevExpress.Xpf.Core.DXMessageBox.Show("El Asegurado que intenta agregar ya había sido añadido", "Atención")
                Exit Sub
            End If

            Dim rea As New entidadespolizas
            rea.entidades = entidad
            ra.entidadespolizas.Add(rea)

            ' ToList produces a snapshot, so the grid would not see the Add unless ItemsSource is
            ' reassigned. Holder links are excluded because they are not shown as insured.
            gcAsegurados.ItemsSource = ra.entidadespolizas.Where(Function(x) Not x.EsTomador).ToList


        End If


    End Sub

    ''' <summary>
    ''' Runs the same holder and duplicate checks as creating a new entity, but as one If/ElseIf
    ''' chain. EstableceAlerta runs after any confirmed pick, including a rejected one.
    ''' </summary>
    Private Sub btAñadirAseguradoExistente_ItemClick(sender As Object, e As DevExpress.Xpf.Bars.ItemClickEventArgs)

        ' The splash is shown before the entity list dialog is built.
        DevExpress.Xpf.Core.DXSplashScreen.Show(Of SplashScreenJalberen)(System.Windows.WindowStartupLocation.CenterScreen, Nothing, DevExpress.Xpf.Core.SplashScreenClosingMode.Default)
        DevExpress.Xpf.Core.DXSplashScreen.SetState("Cargando ...")

        Dim dxwEnt As New dxwEntidades(bd, False, False)
        If dxwEnt.ShowDialog Then
            Dim entidad = bd.entidades.First(Function(x) x.idEntidad = dxwEnt.idEntidad)

            If entidad.CIF = ra.CifTomadorTmp Then
                DevExpress.Xpf.Core.DXMessageBox.Show("El Asegurado que intenta agregar ya es el tomador", "Atención")
            ElseIf ra.entidadespolizas.Any(Function(x) x.entidades.idEntidad = entidad.idEntidad) Then
                DevExpress.Xpf.Core.DXMessageBox.Show("El Asegurado que intenta agregar ya había sido añadido", "Atención")
            Else
                Dim rea As New entidadespolizas
                rea.entidades = entidad
                ra.entidadespolizas.Add(rea)

                gcAsegurados.ItemsSource = ra.entidadespolizas.Where(Function(x) Not x.EsTomador).ToList
            End If
            EstableceAlerta()
        End If

    End Sub


#Region "Gestiones"
    ''' <summary>
    ''' New management rows default to server time from AhoraMysql(bd) and to the enumeration with
    ''' code "TGP.OTRAS". First throws if no enumeration has that code.
    ''' </summary>
    Private Sub tvGestiones_InitNewRow(sender As Object, e As InitNewRowEventArgs)
        gcGestiones.SetCellValue(e.RowHandle, "Fecha", AhoraMysql(bd))
        gcGestiones.SetCellValue(e.RowHandle, "idTipo", bd.enumeraciones.First(Function(x) x.Codigo = "TGP.OTRAS").idEnumeracion)
    End Sub

    Private Sub tvGestiones_ValidateRow(sender As Object, e As GridRowValidationEventArgs) Handles tvGestiones.ValidateRow
        Dim gestion = CType(gcGestiones.CurrentItem, gestionespolizassg)

        ' The user is filled in only when empty, so a row keeps its original author when it is
        ' edited later.
        If Not gestion.idUsuario.HasValue Then
            gestion.idUsuario = dsc.idUsuario
        End If
    End Sub

#End Region
#Region "Documentos"

    Private Sub VerDocumento(sender As Object, e As RoutedEventArgs)
        Try
            If gcDocumentos.CurrentItem IsNot Nothing Then
                Dim rdc = CType(gcDocumentos.CurrentItem, documentospolizassg)

                ' Only rows whose attached record has both a name and content can be opened.
                If rdc IsNot Nothing AndAlso rdc.ficheros IsNot Nothing AndAlso rdc.ficheros.NombreFichero IsNot Nothing AndAlso rdc.ficheros.Fichero IsNot Nothing Then
                    ' The content is written under its stored file name into a directory from
                    ' ObtieneDirectorioAleatorio. Process.Start then opens it with the program
                    ' associated with its extension.
                    Dim dir = tsl5.Utilidades.ObtieneDirectorioAleatorio & "\" & rdc.ficheros.NombreFichero
                    tsl5.Utilidades.ByteArrayAFichero(rdc.ficheros.Fichero, dir, True)
                    System.Diagnostics.Process.Start(dir)
                End If
            End If
        Catch ex As Exception
            DevExpress.Xpf.Core.DXMessageBox.Show(ex.Message, "Error al abrir fichero")
        End Try

    End Sub

    Private Sub Examinar(sender As Object, e As RoutedEventArgs) Handles btFichero.DefaultButtonClick
        Try
            Dim poliza = CType(DataContext, polizassg)

            ' This is only a warning; attaching still goes ahead.
            If poliza.TieneSuplementoPosterior Then
                DevExpress.Xpf.Core.DXMessageBox.Show("Atención, la póliza actual tiene un suplemento", "Advertencia")
            End If

            Dim ofd As New Microsoft.Win32.OpenFileDialog
            If ofd.ShowDialog Then
                ' With no focused row, a new row is added so the file has a document to go into.
                If gcDocumentos.CurrentItem Is Nothing Then
                    tvDocumentos.AddNewRow(False)
                End If

                Dim rdc = CType(gcDocumentos.CurrentItem, documentospolizassg)
                Dim fi As New FileInfo(ofd.FileName)
                ' The limit is 50 * 1024 * 1024 = 52,428,800 bytes, checked before the file is
                ' read into memory.
                If fi.Length > 50 * 1024 * 1024 Then 'Compruebo el tamaño 05-02-2015
                    DevExpress.Xpf.Core.DXMessageBox.Show("El fichero no puede ser mayor de 50 Mb", "Atención")
                    Exit Sub
                End If
                Dim bytes = IO.File.ReadAllBytes(ofd.FileName)
                Dim idTipoFichero = bd.enumeraciones.First(Function(x) x.Codigo = "TIPFIC.DOCPOL").idEnumeracion

                ' An existing ficheros record is reused, so choosing a new file overwrites name,
                ' content and dates in place.
                If rdc.ficheros Is Nothing Then
                    Dim rdcf As New ficheros
                    rdc.ficheros = rdcf
                End If

                ' Pushes the name into the open cell editor; otherwise posting the editor below
                ' could write back the old text.
                If tvDocumentos.ActiveEditor IsNot Nothing Then
                    tvDocumentos.ActiveEditor.EditValue = Path.GetFileName(ofd.FileName)
                End If

                rdc.ficheros.NombreFichero = Path.GetFileName(ofd.FileName)
                rdc.ficheros.Fichero = bytes
                rdc.ficheros.Fecha = tsl5.bbdd.AhoraMysql(bd)
                rdc.ficheros.Descripcion = rdc.Descripcion
                rdc.ficheros.idTipo = idTipoFichero

                ' Attaching counts as checking. FechaComprobacion equals Fecha, and the same user
                ' is both checker and attacher.
                rdc.Fecha = tsl5.bbdd.AhoraMysql(bd)
                rdc.FechaComprobacion = rdc.Fecha

                Dim usuario = bd.usuarios.First(Function(x) x.idUsuario = dsc.idUsuario)
                rdc.idUsuarioComprueba = dsc.idUsuario
                rdc.idUsuarioAdjuntaFichero = dsc.idUsuario
                rdc.usuarios = usuario
                rdc.usuarios1 = usuario

                ' The file now comes from disk, so the link to a mail is cleared.
                rdc.idCorreoSeltefen = Nothing
                rdc.correos = Nothing

                ' Posts and closes the editor, then refreshes the row so values set directly on
                ' the object appear in the grid.
                tvDocumentos.PostEditor()
                tvDocumentos.CloseEditor()
                gcDocumentos.RefreshRow(tvDocumentos.FocusedRowHandle)

            End If
        Catch ex As IOException
            ' IO errors only show their message; any other error is also passed to
            ' ErrorNoControladoAp.
            DevExpress.Xpf.Core.DXMessageBox.Show(ex.Message, "Error al abrir fichero")
            Exit Sub

        Catch ex As Exception
            FuncionesDinamicas.ErrorNoControladoAp(Me, ex)
            DevExpress.Xpf.Core.DXMessageBox.Show(ex.Message, "Error")
            Exit Sub
        End Try


    End Sub


    Private Sub tvDocumentos_InitNewRow(sender As Object, e As InitNewRowEventArgs) Handles tvDocumentos.InitNewRow
        ' Uses the local clock, whereas attaching a file uses server time.
        gcDocumentos.SetCellValue(e.RowHandle, "Fecha", Now)
    End Sub


    Private Sub CancelarDocumento(sender As Object, e As RoutedEventArgs)
        Try
            If gcDocumentos.CurrentItem IsNot Nothing Then
                Dim rdc = CType(gcDocumentos.CurrentItem, documentospolizassg)

                If rdc IsNot Nothing Then
                    ' After Yes, the ficheros record is deleted from the context and the check
                    ' date and mail link are cleared. The document row itself stays.
                    If DevExpress.Xpf.Core.DXMessageBox.Show("¿Desea Eliminar el Documento Asociado?", "Atención", MessageBoxButton.YesNo) = MessageBoxResult.Yes Then
                        If rdc.ficheros IsNot Nothing Then
                            bd.ficheros.DeleteObject(rdc.ficheros)
                        End If
                        rdc.ficheros = Nothing
                        rdc.FechaComprobacion = Nothing

                        rdc.idCorreoSeltefen = Nothing
                        rdc.correos = Nothing
                        gcDocumentos.View.CommitEditing()
                        gcDocumentos.RefreshRow(gcDocumentos.View.FocusedRowHandle)
                    End If
                End If

            End If

        Catch ex As Exception

        End Try

    End Sub

    Private Sub tvDocumentos_CellValueChanged(sender As Object, e As DevExpress.Xpf.Grid.CellValueChangedEventArgs) Handles tvDocumentos.CellValueChanged
        Dim documento = CType(e.Row, documentospolizassg)

        Select Case CType(e.Column, GridColumn).FieldName.ToLower
            Case "fechacomprobacion"
                ' Setting a check date records the current user as checker. Clearing it leaves the
                ' previous checker in place.
                If (e.Value IsNot Nothing) Then
                    documento.idUsuarioComprueba = dsc.idUsuario

                    documento.usuarios = bd.usuarios.First(Function(x) x.idUsuario = dsc.idUsuario)
                End If

        End Select
    End Sub


    Private Sub tvDocumentos_CellValueChanging(sender As Object, e As DevExpress.Xpf.Grid.CellValueChangedEventArgs) Handles tvDocumentos.CellValueChanging
        Select Case CType(e.Column, GridColumn).FieldName.ToLower
            Case "documentocomprobado"
                'se añade para validar inmediatamente el valor del check 
                gcDocumentos.View.CommitEditing(True, False)

        End Select

    End Sub

#End Region

    Private Sub btBuscarSubAgente_Click(sender As Object, e As RoutedEventArgs)
        'añadido el 27/01/2024 VALIDACIÓN PARA POLIZAS NO CONCLUIDAS
        If ra.idAgente_Nulable.HasValue Then
            Dim tmp As New dxwSubAgentes(bd, ra.idAgente)
            If tmp.ShowDialog Then
                ra.idSubAgente = tmp.idSubAgente
                ' Refreshes the displayed sub-agent name after the id changes.
                ra.RefrescaNombreSubAgente()
            End If
        Else
            DevExpress.Xpf.Core.DXMessageBox.Show("Antes debe asignar el agente", "Atención")
            Exit Sub
        End If

    End Sub

End Class
