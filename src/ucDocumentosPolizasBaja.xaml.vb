' Lists the document rows of the vf_documentospolizassgextendidas view, filtered by FechaBaja
' range and free text, and saves edits to their attached file and check fields back to
' documentospolizassg. ObtieneBD must run first, because it sets bd, which permissions, queries,
' saves and file viewing all use. A refresh or the search button calls ObtienePolizasAsync, which
' reads the filter controls, runs ObtienePolizas on a worker thread or behind a splash screen, and
' binds the result to gcDocumentos. On save, AntesGuardar copies each modified view row onto its
' table row through a second context and then cancels the normal save of bd.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Linq.Dynamic
Imports bdGestionSeltefen
Imports DevExpress
Imports DevExpress.Xpf
Imports DevExpress.Xpf.Bars
Imports DevExpress.Xpf.Core
Imports DevExpress.Xpf.Editors
Imports DevExpress.Xpf.Grid
Imports tsWPF
Public Class ucDocumentosPolizasBaja
#Region " DECLARACIONES "
    Private bd As gestionseltefenEntities

    ''' <summary>
    ''' These field lists are passed to GeneraExpresionBusqueda, which builds the dynamic Where text
    ''' for the search box.
    ''' </summary>
    Private _CamposBusquedaNumericos() As String = {"idPoliza"}
    Private _CamposBusquedaAlfabeticos() As String = {"Tomador", "NumeroPoliza", "Matricula", "CIFTomador"}

    Public Overrides ReadOnly Property idRegistroAplicacionActual As String
        Get
            Return "DocumentosPolizasBaja"
        End Get
    End Property
    Public Overrides ReadOnly Property DescripcionRegistro As String
        Get
            Return "Documentos Pólizas Baja"
        End Get
    End Property
    Public Overrides ReadOnly Property NombreTablaBase As String
        Get
            Return "vf_documentospolizassg"
        End Get
    End Property
    Public Overrides Sub EstableceDataContextSecundarios(Optional Background As Boolean = False)

    End Sub
    Public Overrides Sub EstableceTitulo()

        Me.docpanel.Caption = "Documentos de Pólizas Baja"

    End Sub

    Public Overrides Sub Cargado()
        GridSeleccion = Me.gcDocumentos
        ' Adds grid columns for every property of the view type.
        AgregaTodosCampos(Me.gcDocumentos, GetType(vf_documentospolizassgextendidas), False, True)
        Me.HabilitarRefresco = True
        gcFichero.ReadOnly = True
        ' The first search only returns rows with no FechaBaja or a FechaBaja in the last 90 days,
        ' unless the user clears or changes this date.
        Me.teFechaInicio.EditValue = Today.AddDays(-90)

    End Sub
    Public Overrides Function EstableceDCPrincipal(Optional Background As Boolean = False, Optional FuerzaNuevo As Boolean = False, Optional Refrescar As Boolean = False) As Comun.EstadosAplicacion
        Try

            ' Data loads only on an explicit refresh, or on a background refresh once the grid
            ' already has data. The very first load waits for the search button.
            ' ObtienePolizasAsync is not awaited and handles its own errors, so this Catch only
            ' sees failures raised before its first Await.
            If (Background AndAlso Me.gcDocumentos.ItemsSource IsNot Nothing) Or Refrescar Then

                ObtienePolizasAsync(Background)
            End If
        Catch ex As Exception
            ErrorNoControladoAp(Me, ex)
            If DXSplashScreen.IsActive Then DXSplashScreen.Close()
            DXMessageBox.Show(ex.Message, "Error")
        End Try


        ' The same state is returned whether or not a load was started or failed.
        Return Comun.EstadosAplicacion.EN_MODIFICACION
    End Function

    Public Overrides Function ObtieneBD() As Object
        ' The new context is kept in bd, which every other member here reads.
        bd = gestionseltefenEntities.NuevoContexto(False, False, True, Nothing, True, Nothing)
        Return bd
    End Function

    Public Overrides Function ObtienePermisos() As tsWPF.Permisos
        Dim p As tsWPF.Permisos

        ' Permissions come from the "AP.SEG-GENERALES" code for the current user. Deleting and
        ' creating rows are then turned off for this list.
        p = bdGestionSeltefen.Utilidades.ObtienePermisos(bd, "AP.SEG-GENERALES", bdGestionSeltefen.Utilidades.dsc.idUsuario)
        p.Eliminar = False
        p.Nuevos = False
        Return p
    End Function


#End Region


#Region " PROPIAS "


#End Region


#Region " EVENTOS CONTROLES "

    Private Sub Nuevo() Handles Me.BotonNuevoPulsado
        ' The "new" button opens an empty ucPolizaSG rather than adding a row to this list.
        Dim Ap As New ucPolizaSG(Nothing, Nothing, Nothing)
        AbrirAp(Ap, "")
    End Sub

    ''' <summary>
    ''' Builds one LINQ query over the view, adding each active filter as another Where so that all
    ''' of them must hold. Results are sorted by Fecha ascending.
    ''' </summary>
    Public Function ObtienePolizas(BackGround As Boolean, FechaInicio As Date?, FechaFin As Date?, PendientesDocumentacion As Boolean, PendientesRevision As Boolean, SuplementosPendientesRevision As Boolean, TextoBusqueda As String) As List(Of vf_documentospolizassgextendidas)
        Dim Resultado As List(Of vf_documentospolizassgextendidas)
        Dim Cont As Integer = 0
        Dim p As IQueryable(Of vf_documentospolizassgextendidas) = bd.vf_documentospolizassgextendidas.AsQueryable

        ' A foreground call rethrows on the first failure. A background call retries until the
        ' fourth failure: Cont reaches 4, so 4 > 3 throws.
        Do
            Try
                ' The query is rebuilt from scratch on each attempt, so a retry never stacks
                ' filters from an earlier attempt.
                p = bd.vf_documentospolizassgextendidas.AsQueryable
                If TextoBusqueda <> "" Then
                    Dim Params(0) As Object

                    Dim s As String
                    s = tsWPF.Utilidades.Varias.GeneraExpresionBusqueda(TextoBusqueda, _CamposBusquedaNumericos, _CamposBusquedaAlfabeticos, Nothing, Nothing, "and")

                    ' Params is a one-element array holding Nothing; all search values are inside
                    ' the expression string s.
                    p = p.Where(s, Params)
                End If

                ' Rows with no FechaBaja pass both date filters. For example, with FechaInicio set
                ' 90 days back, a row without FechaBaja is still listed.
                If FechaInicio IsNot Nothing Then p = p.Where(Function(x) x.FechaBaja Is Nothing OrElse x.FechaBaja >= FechaInicio.Value)
                If FechaFin IsNot Nothing Then p = p.Where(Function(x) x.FechaBaja Is Nothing OrElse x.FechaBaja <= FechaFin.Value)

                ' The calls in this class always pass False for the three flags below, so these
                ' filters only apply when another caller sets them.
                If PendientesDocumentacion Then
                    p = p.Where(Function(x) x.FechaAceptacionPresupuesto.HasValue And x.Obligatorio _
                                And x.idFichero Is Nothing And x.FechaComprobacion Is Nothing)
                End If

                If PendientesRevision Then
                    p = p.Where(Function(x) x.FechaAceptacionPresupuesto.HasValue _
                                And x.idFichero IsNot Nothing And x.FechaComprobacion Is Nothing)

                End If

                If SuplementosPendientesRevision Then
                    p = p.Where(Function(x) x.FechaAceptacionPresupuesto.HasValue _
                                And x.NumeroSuplemento > 0 And x.FechaDocumentosSuplementoRevisado Is Nothing)

                End If

                Resultado = p.OrderBy(Function(X) X.Fecha).ToList
                Exit Do
            Catch ex As Exception
                Cont += 1
                If Not BackGround Then
                    Throw New Exception(ex.Message, ex)
                Else
                    If Cont > 3 Then
                        Throw New Exception(ex.Message, ex)
                    End If

                End If
            End Try
        Loop

        Return Resultado
    End Function

    ''' <summary>
    ''' Reads the filter controls on the UI thread before any Await, so the worker thread only gets
    ''' plain values. The grid is then bound back on the UI thread.
    ''' </summary>
    Public Async Sub ObtienePolizasAsync(Background As Boolean, Optional idRamo As Integer? = Nothing, Optional idTipoDocumento As Integer? = Nothing, Optional idCia As Integer? = Nothing)
        Try
            Dim Polizas As New List(Of vf_documentospolizassgextendidas)
            Dim FechaInicio As Date? = Nothing
            Dim FechaFin As Date? = Nothing

            If Me.teFechaInicio.EditValue IsNot Nothing Then FechaInicio = DirectCast(Me.teFechaInicio.EditValue, Date?)
            If Me.teFechaFin.EditValue IsNot Nothing Then FechaFin = DirectCast(Me.teFechaFin.EditValue, Date?)

            Dim PendientesRevision As Boolean = False
            Dim PendientesDocumentacion As Boolean = False
            Dim SuplementosPendientesRevision As Boolean = False
            Dim TextoBusqueda As String = Me.teBusqueda.Text.Trim

            ' In background mode the whole container is disabled while the query runs off the UI
            ' thread. In foreground mode the query blocks the UI behind a splash screen.
            If Background Then
                Me.ContenedorAplicacion.IsEnabled = False
                Await Task.Run(Sub()
                                   Polizas = ObtienePolizas(Background, FechaInicio, FechaFin, PendientesDocumentacion, PendientesRevision, SuplementosPendientesRevision, TextoBusqueda)
                               End Sub)
            Else
                If Not DXSplashScreen.IsActive Then DXSplashScreen.Show(Of SplashScreenJalberen)(WindowStartupLocation.CenterScreen, Nothing, SplashScreenClosingMode.Default)
                DXSplashScreen.SetState("Buscando Polizas ...")
                Polizas = ObtienePolizas(Background, FechaInicio, FechaFin, PendientesDocumentacion, PendientesRevision, SuplementosPendientesRevision, TextoBusqueda)
            End If

            ' The grid and the DataContext share the same list instance.
            Me.gcDocumentos.ItemsSource = Polizas
            Me.DataContext = Polizas
        Catch ex As Exception
            If DXSplashScreen.IsActive Then DXSplashScreen.Close()
            DXMessageBox.Show(ex.Message, "Error")
        Finally
            ' Runs on success and on error, so the container is always re-enabled and the splash
            ' screen always closed.
            Me.ContenedorAplicacion.IsEnabled = True
            If DXSplashScreen.IsActive Then DXSplashScreen.Close()
        End Try
    End Sub

    ''' <summary>
    ''' Opens the full policy screen for the idPoliza of the current grid row.
    ''' </summary>
    Private Sub ApLineas_Enlazar(Celda As EditGridCellData, Defecto As Boolean) Handles Me.Enlazar
        If Me.gcDocumentos.CurrentItem IsNot Nothing Then
            Dim idp As Integer = DirectCast(Me.gcDocumentos.CurrentItem, vf_documentospolizassgextendidas).idPoliza
            Dim pol As New ucPolizaSG(idp, Nothing, Nothing)
            AbrirAp(pol, "")
        End If
    End Sub

    Private Sub BtBuscar_Click(sender As Object, e As RoutedEventArgs)
        ObtienePolizasAsync(False)
    End Sub

    Private Sub ucDocumentosPolizasBaja_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        Me.teBusqueda.SelectAll()
        Me.HabilitarRefresco = True
    End Sub

    ''' <summary>
    ''' Saves each modified view row separately into documentospolizassg through its own context
    ''' bd2, then cancels the standard save of bd.
    ''' </summary>
    Private Sub ucDocumentosPolizasBaja_AntesGuardar(sender As Object, e As ItemClickEventArgs, ByRef Cancelar As Boolean, ByRef MensajesError As Hashtable, EliminacionManual As Integer) Handles Me.AntesGuardar
        Dim bd2 As gestionseltefenEntities = Nothing
        Try
            ' Only Modified entries whose entity set name matches the view are taken, compared
            ' case-insensitively.
            Dim modificados As IEnumerable(Of ObjectStateEntry) = bd.ObjectStateManager.GetObjectStateEntries(EntityState.Modified).Where(Function(x) x.EntitySet.Name.ToLower = "vf_documentospolizassgextendidas")
            ' bd2 lives only for this save and is disposed in Finally.
            bd2 = gestionseltefenEntities.NuevoContexto(True, False, True, Nothing, True, Nothing)
            bd2.Aplicacion = Me

            For Each f As ObjectStateEntry In modificados
                Dim documentoVista As vf_documentospolizassgextendidas = CType(f.Entity, vf_documentospolizassgextendidas)
                Dim docu As documentospolizassg

                ' The view row's values are copied onto the documentospolizassg row loaded in bd2.


                docu = bd2.documentospolizassg.First(Function(x) x.idDocumento = documentoVista.idDocumento)
                ' File changes are applied only when FicheroModificado_TMP is set. A Fichero_TMP
                ' that holds data means attach or replace; Nothing means remove.
                If documentoVista.FicheroModificado_TMP Then
                    Dim idtipo As Integer
                    If documentoVista.Fichero_TMP IsNot Nothing Then


                        ' A document with no file yet gets a new ficheros row, which bd2 saves
                        ' together with the document.
                        If docu.ficheros Is Nothing Then
                            docu.ficheros = New ficheros

                        End If

                        ' The file type id is looked up by its code; First throws if that code
                        ' does not exist.
                        idtipo = bd2.enumeraciones.First(Function(x) x.Codigo = "TIPFIC.DOCPOL").idEnumeracion
                        docu.ficheros.Fichero = documentoVista.Fichero_TMP
                        docu.ficheros.NombreFichero = documentoVista.NombreFichero
                        ' The timestamp is read through bd, not bd2.
                        docu.ficheros.Fecha = tsl5.bbdd.AhoraMysql(bd)
                        docu.ficheros.Descripcion = docu.Descripcion
                        docu.ficheros.idTipo = idtipo

                        ' idCorreoSeltefen is cleared whenever the attached file is replaced or
                        ' removed.
                        docu.idCorreoSeltefen = Nothing

                    Else

                        ' Removal deletes the stored ficheros row and detaches it from the
                        ' document. If no file was stored, nothing changes.
                        If docu.idFichero IsNot Nothing Then
                            bd2.ficheros.DeleteObject(bd2.ficheros.First(Function(x) x.idFichero = docu.idFichero))
                            docu.idFichero = Nothing
                            docu.idCorreoSeltefen = Nothing

                        End If

                    End If

                End If
                ' These three fields are copied on every modified row, even when no file change
                ' was made.
                docu.idUsuarioAdjuntaFichero = documentoVista.idUsuarioAdjuntaFichero
                docu.idUsuarioComprueba = documentoVista.idUsuarioComprueba
                docu.FechaComprobacion = documentoVista.FechaComprobacion

                ' Saving one row at a time means rows saved before a failure stay saved. The Catch
                ' then ends the loop, so later rows are not attempted.
                bd2.SaveChanges()
                ' Once saved, the view row is reset to Unchanged so bd no longer treats it as
                ' modified. A row whose save failed stays modified and can be saved again.
                bd.ObjectStateManager.ChangeObjectState(documentoVista, EntityState.Unchanged)
            Next

        Catch ex As Exception
            ErrorNoControladoAp(Me, ex)
            DXMessageBox.Show(ex.Message, "Error Guardando Cambios")
        Finally
            If bd2 IsNot Nothing Then bd2.Dispose()
        End Try


        ' Set even after an error, so the standard save of bd never runs for this screen.
        Cancelar = True
    End Sub

    ' Marks the current document's file for deletion on Guardar (AntesGuardar above deletes it).
    Private Sub QuitarDocumento(sender As Object, e As RoutedEventArgs)
        Dim d = TryCast(gcDocumentos.CurrentItem, vf_documentospolizassgextendidas)
        ' Rows whose idFichero is Nothing are ignored, even if Fichero_TMP holds a file attached
        ' but not yet saved.
        If d Is Nothing OrElse d.idFichero Is Nothing Then Exit Sub
        d.Fichero_TMP = Nothing
        d.NombreFichero = Nothing
        d.FicheroModificado_TMP = True
        ' Refreshes the grid so the cleared file name shows at once.
        gcDocumentos.RefreshData()
    End Sub

    ''' <summary>
    ''' Opens the current row's file with the shell's default program after writing it to a new
    ''' random directory under its own file name.
    ''' </summary>
    Private Sub VerDocumento(sender As Object, e As RoutedEventArgs)
        Try
            If gcDocumentos.CurrentItem IsNot Nothing Then
                Dim documento As vf_documentospolizassgextendidas = DirectCast(gcDocumentos.CurrentItem, vf_documentospolizassgextendidas)

                If documento IsNot Nothing Then
                    ' An unsaved or already viewed file is taken from Fichero_TMP without a
                    ' database query.
                    If documento.Fichero_TMP IsNot Nothing Then
                        Dim f As String = tsl5.Utilidades.ObtieneDirectorioAleatorio & "\" & documento.NombreFichero
                        tsl5.Utilidades.ByteArrayAFichero(documento.Fichero_TMP, f, True)
                        Process.Start(f)

                    Else
                        If documento.idFichero IsNot Nothing Then
                            ' Otherwise the file is loaded from bd and cached in Fichero_TMP and
                            ' NombreFichero, so the next view skips the query.
                            ' FicheroModificado_TMP is left unchanged, so AntesGuardar does not
                            ' treat this as a file change.
                            Dim fich As ficheros = bd.ficheros.First(Function(x) x.idFichero = documento.idFichero)

                            documento.Fichero_TMP = fich.Fichero
                            documento.NombreFichero = fich.NombreFichero
                            Dim f As String = tsl5.Utilidades.ObtieneDirectorioAleatorio & "\" & documento.NombreFichero
                            tsl5.Utilidades.ByteArrayAFichero(documento.Fichero_TMP, f, True)
                            Process.Start(f)

                        End If

                    End If
                End If
            End If

        Catch ex As Exception
            DXMessageBox.Show(ex.Message, "Error")
        End Try

    End Sub

#End Region
End Class
