' Lists policy documents from a view, filtered by a date range, a free-text search and one of
' three pending-state radio buttons, and lets the user open, attach or replace each document's
' file. ObtienePolizasAsync reads the filter controls on the UI thread and passes plain values to
' ObtienePolizas, which builds the query on the shared context bd and retries failures in
' background mode. The resulting list becomes both the grid source and the DataContext. bd must be
' created by ObtieneBD before any query, permission lookup or file lookup runs. On save,
' AntesGuardar copies edited view rows into documentospolizassg through a second context, then
' sets Cancelar to True.
Imports bdGestionSeltefen
Imports tsl5
Imports System.Windows
Imports System.Linq.Dynamic
Imports DevExpress.Xpf.Core
Imports DevExpress.Xpf.Printing
Imports DevExpress.Xpf.Spreadsheet
Imports DevExpress.Spreadsheet
Imports DevExpress.Xpf.Grid
Imports DevExpress.XtraPrinting
Imports DevExpress.Office.History
Imports DevExpress.Xpf.Docking
Imports System.ComponentModel
Imports DevExpress.Xpf.Bars
Imports tsWPF
Imports DevExpress.Xpf.LayoutControl
Imports DevExpress.Xpf.Editors

Public Class ucDocumentosPolizasSG
    Inherits tsUserControl

    Public Overrides ReadOnly Property idRegistroAplicacionActual() As String
        Get
            Return "DocumentosPolizasSG"
        End Get
    End Property

    Public Overrides ReadOnly Property DescripcionRegistro As String
        Get
            Return "Documentos Pólizas S.G."
        End Get
    End Property

    Public Overrides ReadOnly Property NombreTablaBase As String
        Get
            Return "vf_documentospolizassg"
        End Get
    End Property

    ''' <summary>
    ''' Context used by every query, entity-state change and file lookup in this control; it is
    ''' assigned only in ObtieneBD, so the other methods depend on that having run first.
    ''' </summary>
    Dim bd As gestionseltefenEntities
    Public Sub New()
        InitializeComponent()
    End Sub

    ''' <summary>
    ''' Background calls run the query on a worker thread with the container disabled; foreground
    ''' calls show a splash screen and query on the UI thread.
    ''' </summary>
    Public Async Sub ObtienePolizasAsync(Background As Boolean, Optional idRamo As Integer? = Nothing, Optional idTipoDocumento As Integer? = Nothing, Optional idCia As Integer? = Nothing)

        Try
            Dim Lista As New List(Of vf_documentospolizassgextendidas)
            Dim FechaInicio As Date? = Nothing
            Dim FechaFin As Date? = Nothing

            ' Filter values are read here, before any Task.Run, because WPF editors may only be
            ' touched from the UI thread.
            If teFechaInicio.EditValue IsNot Nothing Then FechaInicio = DirectCast(teFechaInicio.EditValue, Date?)
            If teFechaFin.EditValue IsNot Nothing Then FechaFin = DirectCast(teFechaFin.EditValue, Date?)

            Dim PendientesRevision As Boolean? = rbPendientesRevision.IsChecked
            Dim PendientesDocumentacion As Boolean? = rbPendientesDocumentacion.IsChecked
            Dim SuplementosPendientesRevision As Boolean? = rbSuplementosPendientesRevision.IsChecked
            ' Trimming means a search of only spaces counts as empty and adds no search filter.
            Dim TextoBusqueda As String = teBusqueda.Text.Trim()

            If Background Then
                ' Stays disabled until the Finally block, so the filters cannot be changed and no
                ' second search can start while the worker runs.
                ContenedorAplicacion.IsEnabled = False
                'Efectuamos la parte no visual en otro hilo
                Await Task.Run(Sub() Lista = ObtienePolizas(Background, FechaInicio, FechaFin, PendientesDocumentacion.Value, PendientesRevision.Value, SuplementosPendientesRevision.Value, TextoBusqueda))
            Else
                If Not DevExpress.Xpf.Core.DXSplashScreen.IsActive Then DXSplashScreen.Show(Of SplashScreenJalberen)(WindowStartupLocation.CenterScreen)
                DXSplashScreen.SetState("Buscando Polizas ...")
                Lista = ObtienePolizas(Background, FechaInicio, FechaFin, PendientesDocumentacion.Value, PendientesRevision.Value, SuplementosPendientesRevision.Value, TextoBusqueda)
            End If

            ' Both assignments run on the UI thread after the Await, so the grid and the bindings
            ' share the same list instance.
            gcDocumentos.ItemsSource = Lista
            DataContext = Lista

        Catch ex As Exception
            ' Closing the splash here, before the message box, keeps the error from being hidden
            ' behind it.
            If DevExpress.Xpf.Core.DXSplashScreen.IsActive Then DXSplashScreen.Close()
            DXMessageBox.Show(ex.Message, "Error")
        Finally
            ' Runs on every path, including foreground calls that never disabled the container.
            ContenedorAplicacion.IsEnabled = True
            If DevExpress.Xpf.Core.DXSplashScreen.IsActive Then DXSplashScreen.Close()
        End Try

    End Sub


    ''' <summary>
    ''' Search field lists passed to GeneraExpresionBusqueda: idPoliza is the numeric field and the
    ''' other four are text fields.
    ''' </summary>
    Dim _CamposBusquedaNumericos As String() = {"idPoliza"}
    Dim _CamposBusquedaAlfabeticos As String() = {"Tomador", "NumeroPoliza", "Matricula", "CIFTomador"}

    ''' <summary>
    ''' All active filters combine as successive Where calls. A foreground call rethrows on the
    ''' first failure. A background call retries: Intentos reaches 1, 2 and 3 without throwing, so
    ''' the fourth failure rethrows, giving four attempts in all.
    ''' </summary>
    Public Function ObtienePolizas(BackGround As Boolean, FechaInicio As Date?, FechaFin As Date?, PendientesDocumentacion As Boolean, PendientesRevision As Boolean, SuplementosPendientesRevision As Boolean, TextoBusqueda As String) As List(Of vf_documentospolizassgextendidas)


        Dim Intentos As Integer = 0
        Dim q As IQueryable(Of vf_documentospolizassgextendidas) = bd.vf_documentospolizassgextendidas.AsQueryable
        Do While True
            Try
                ' Rebuilding q from the base set keeps a retry from stacking filters left over
                ' from the failed attempt.
                q = bd.vf_documentospolizassgextendidas.AsQueryable

                If TextoBusqueda <> "" Then
                    ' The generated expression is a string, applied through the
                    ' System.Linq.Dynamic string overload of Where.
                    Dim exBusqueda As String = tsWPF.Utilidades.Varias.GeneraExpresionBusqueda(TextoBusqueda, _CamposBusquedaNumericos, _CamposBusquedaAlfabeticos, Nothing, Nothing, "and")
                    q = q.Where(exBusqueda, Nothing)
                End If


                ' Rows with no Fecha pass both date bounds, so undated documents appear whatever
                ' the range. With FechaInicio set to 1 March, a row dated 5 March and a row with
                ' no date are kept, and a row dated 1 February is dropped.
                If FechaInicio.HasValue Then
                    q = q.Where(Function(x) x.Fecha Is Nothing OrElse x.Fecha >= FechaInicio.Value)
                End If

                If FechaFin.HasValue Then
                    q = q.Where(Function(x) x.Fecha Is Nothing OrElse x.Fecha <= FechaFin.Value)
                End If

                If PendientesDocumentacion Then
                    ' Pending documentation: budget accepted, document mandatory, no file attached
                    ' and not yet checked.
                    q = q.Where(Function(x) x.FechaAceptacionPresupuesto.HasValue And x.Obligatorio And x.idFichero Is Nothing And x.FechaComprobacion Is Nothing)
                End If

                If PendientesRevision Then
                    ' Pending review: budget accepted, file attached and not yet checked.
                    q = q.Where(Function(x) x.FechaAceptacionPresupuesto.HasValue And x.idFichero IsNot Nothing And x.FechaComprobacion Is Nothing)
                End If

                If SuplementosPendientesRevision Then
                    ' Supplements pending review: budget accepted, supplement number above zero
                    ' and supplement documents not yet reviewed.
                    q = q.Where(Function(x) x.FechaAceptacionPresupuesto.HasValue And x.NumeroSuplemento > 0 And x.FechaDocumentosSuplementoRevisado Is Nothing)
                End If

                ' ToList runs the query inside the Try, so database errors reach the retry logic.
                Return q.OrderBy(Function(X) X.Fecha).ToList

            Catch ex As Exception
                Intentos += 1
                ' The new exception keeps the same message and carries the original as its
                ' InnerException.
                If Not BackGround Then Throw New Exception(ex.Message, ex)
                If Intentos > 3 Then Throw New Exception(ex.Message, ex)
            End Try
        Loop

        Return q.OrderBy(Function(X) X.Fecha).ToList

    End Function


    ''' <summary>
    ''' Opens the current row's policy in a ucPolizaSG screen by idPoliza; nothing happens when
    ''' there is no current row.
    ''' </summary>
    Private Sub ApLineas_Enlazar(Celda As EditGridCellData, Defecto As Boolean) Handles Me.Enlazar

        If gcDocumentos.CurrentItem IsNot Nothing Then


            Dim idPoliza As Integer = CType(gcDocumentos.CurrentItem, vf_documentospolizassgextendidas).idPoliza

            FuncionesDinamicas.AbrirAp(New ucPolizaSG(idPoliza, Nothing, Nothing), "")
        End If

    End Sub


    Private Sub BtBuscar_Click(sender As Object, e As RoutedEventArgs)
        ' Foreground search, so a splash screen shows and any error is reported at once, without
        ' retries.
        ObtienePolizasAsync(False)
    End Sub

    Private Sub ucDocumentosPolizasSG_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        ' Selecting the search text lets new typing replace the previous search.
        teBusqueda.SelectAll()
        HabilitarRefresco = True
    End Sub


    Public Overrides Sub Cargado()


        GridSeleccion = gcDocumentos

        Dim TipoVista As Type = GetType(vf_documentospolizassgextendidas)
        ' Builds the grid columns from the properties of the view type.
        gcDocumentos.AgregaTodosCampos(TipoVista, False, True)

        HabilitarRefresco = True
        ' The file column is read-only, and files are opened and attached through its buttons instead.
        gcFichero.ReadOnly = True

        ' The start date defaults to 90 days before today, with no end date.
        teFechaInicio.EditValue = Today.AddDays(-90)
    End Sub


    Private Sub Nuevo() Handles Me.BotonNuevoPulsado
        ' With no idPoliza, the policy screen opens empty.
        FuncionesDinamicas.AbrirAp(New ucPolizaSG(Nothing, Nothing, Nothing), "")
    End Sub


    Public Overrides Sub EstableceTitulo()
        docpanel.Caption = "Documentos de Pólizas"
    End Sub


    Public Overrides Sub EstableceDataContextSecundarios(Optional Background As Boolean = False)
    End Sub

    ''' <summary>
    ''' In VB, And binds tighter than Or, so this reloads when a background refresh finds data
    ''' already loaded, or whenever Refrescar is set; a first foreground load queries nothing here.
    ''' ObtienePolizasAsync handles its own errors, and the function returns Hecho on every path,
    ''' including after an error.
    ''' </summary>
    Public Overrides Function EstableceDCPrincipal(Optional Background As Boolean = False, Optional FuerzaNuevo As Boolean = False, Optional Refrescar As Boolean = False) As Comun.EstadosAplicacion
        Try

            If Background And gcDocumentos.ItemsSource IsNot Nothing Or Refrescar Then 'Ya hay informacion cargada

                ObtienePolizasAsync(Background)


            End If

        Catch ex As Exception
            FuncionesDinamicas.ErrorNoControladoAp(Me, ex)
            If DXSplashScreen.IsActive Then DXSplashScreen.Close()
            DXMessageBox.Show(ex.Message, "Error")
        End Try
        Return Comun.EstadosAplicacion.Hecho

    End Function

    Public Overrides Function ObtieneBD() As Object

        ' Creates a new main context on each call and replaces bd.
        bd = gestionseltefenEntities.NuevoContexto(False, False, True, Nothing, True, Nothing)

        Return bd

    End Function

    Public Overrides Function ObtienePermisos() As tsWPF.Permisos

        ' Permissions come from the AP.SEG-GENERALES entry for the current user; deleting and
        ' creating records are then switched off for this list.
        Dim p As tsWPF.Permisos = bdGestionSeltefen.Utilidades.ObtienePermisos(bd, "AP.SEG-GENERALES", bdGestionSeltefen.Utilidades.dsc.idUsuario)
        p.Eliminar = False
        p.Nuevos = False
        Return p

    End Function

    ''' <summary>
    ''' For each modified view row, this loads the matching documentospolizassg row by idDocumento
    ''' in a separate context, copies the file and check fields, and saves that row immediately. If
    ''' one row fails, the loop stops and rows saved before it stay saved. Cancelar is set to True
    ''' on every path, including after an error.
    ''' </summary>
    Private Sub ucDocumentosPolizasSG_AntesGuardar(sender As Object, e As ItemClickEventArgs, ByRef Cancelar As Boolean, ByRef MensajesError As Hashtable, EliminacionManual As Integer) Handles Me.AntesGuardar
        Dim bdDocumentos As gestionseltefenEntities = Nothing
        Try
            ' Only Modified entries whose entity set name matches the view, compared in lower
            ' case, are processed.
            Dim lModificados = (From x In bd.ObjectStateManager.GetObjectStateEntries(EntityState.Modified) Where x.EntitySet.Name.ToLower = "vf_documentospolizassgextendidas")

            bdDocumentos = gestionseltefenEntities.NuevoContexto(True, False, True, Nothing, True, Nothing)
            bdDocumentos.Aplicacion = Me

            For Each EntidadModificada In lModificados

                'Desconectamos la copia del origen
                Dim documentoVista As vf_documentospolizassgextendidas = CType(EntidadModificada.Entity, vf_documentospolizassgextendidas)
                ' First throws when no document has that idDocumento, which ends the loop in the
                ' Catch.
                Dim dpSG As documentospolizassg = bdDocumentos.documentospolizassg.First(Function(x) x.idDocumento = documentoVista.idDocumento)

                ' A pending file is written into the existing ficheros row, or a new one is
                ' created. Fichero_TMP set to Nothing while FicheroModificado_TMP is True deletes
                ' the stored file instead.
                If documentoVista.FicheroModificado_TMP Then
                    If documentoVista.Fichero_TMP IsNot Nothing Then
                        If dpSG.ficheros Is Nothing Then dpSG.ficheros = New ficheros
                        ' Every stored file gets the enumeration whose code is TIPFIC.DOCPOL as
                        ' its type.
                        Dim idEnumeracion As Integer = bdDocumentos.enumeraciones.First(Function(x) x.Codigo = "TIPFIC.DOCPOL").idEnumeracion
                        dpSG.ficheros.Fichero = documentoVista.Fichero_TMP
                        dpSG.ficheros.NombreFichero = documentoVista.NombreFichero
                        ' The timestamp comes from bbdd.AhoraMysql and is read through the main
                        ' context bd, not bdDocumentos.
                        dpSG.ficheros.Fecha = bbdd.AhoraMysql(bd)
                        dpSG.ficheros.Descripcion = dpSG.Descripcion
                        dpSG.ficheros.idTipo = idEnumeracion
                        ' Replacing or removing the file also drops the idCorreoSeltefen link.
                        dpSG.idCorreoSeltefen = Nothing
                    ElseIf dpSG.idFichero IsNot Nothing Then
                        bdDocumentos.ficheros.DeleteObject(bdDocumentos.ficheros.First(Function(x) x.idFichero = dpSG.idFichero))
                        dpSG.idFichero = Nothing
                        dpSG.idCorreoSeltefen = Nothing
                    End If
                End If

                ' These three fields are copied even when the file is unchanged, so marking a
                ' document as checked without attaching a file is also saved.
                dpSG.idUsuarioAdjuntaFichero = documentoVista.idUsuarioAdjuntaFichero
                dpSG.idUsuarioComprueba = documentoVista.idUsuarioComprueba
                dpSG.FechaComprobacion = documentoVista.FechaComprobacion

                bdDocumentos.SaveChanges()
                ' Marking the view row Unchanged keeps the main context from trying to persist it
                ' after its values are copied and saved above.
                bd.ObjectStateManager.ChangeObjectState(documentoVista, EntityState.Unchanged)

            Next

        Catch ex As Exception
            FuncionesDinamicas.ErrorNoControladoAp(Me, ex)
            DXMessageBox.Show(ex.Message, "Error Guardando Cambios")
        Finally
            ' The second context is disposed on every path, after success or failure.
            If bdDocumentos IsNot Nothing Then bdDocumentos.Dispose()
        End Try

        Cancelar = True
    End Sub

    ' Attaches or replaces the current document's file on Guardar (AntesGuardar above stores it).
    Private Sub AdjuntarDocumento(sender As Object, e As RoutedEventArgs)
        ' With no current row, or a cancelled dialog, nothing changes. Otherwise the file's bytes
        ' are held in memory on the row until the next save.
        Dim d = TryCast(gcDocumentos.CurrentItem, vf_documentospolizassgextendidas)
        Dim ofd As New Microsoft.Win32.OpenFileDialog
        If d Is Nothing OrElse Not ofd.ShowDialog().GetValueOrDefault Then Exit Sub
        d.Fichero_TMP = IO.File.ReadAllBytes(ofd.FileName)
        d.NombreFichero = IO.Path.GetFileName(ofd.FileName)
        d.idUsuarioAdjuntaFichero = bdGestionSeltefen.Utilidades.dsc.idUsuario
        d.FicheroModificado_TMP = True
        ' Marked as edited even when the new file keeps the old name and user, so AntesGuardar finds the row.
        bd.ObjectStateManager.ChangeObjectState(d, EntityState.Modified)
        gcDocumentos.RefreshData()
    End Sub

    ''' <summary>
    ''' A pending in-memory file is shown first. Otherwise the stored file is loaded from bd, and
    ''' its bytes and name are cached on the row so later opens skip the database. Each open writes
    ''' the file to a new random directory and passes the path to Process.Start.
    ''' </summary>
    Private Sub VerDocumento(sender As Object, e As RoutedEventArgs)
        Try
            If gcDocumentos.CurrentItem IsNot Nothing Then


                Dim docPoliSG As vf_documentospolizassgextendidas = CType(gcDocumentos.CurrentItem, vf_documentospolizassgextendidas)

                If docPoliSG IsNot Nothing Then
                    If docPoliSG.Fichero_TMP IsNot Nothing Then
                        Dim NombreFichero As String = tsl5.Utilidades.ObtieneDirectorioAleatorio() + "\" + docPoliSG.NombreFichero
                        tsl5.Utilidades.ByteArrayAFichero(docPoliSG.Fichero_TMP, NombreFichero, True)
                        Process.Start(NombreFichero)
                    ElseIf docPoliSG.idFichero IsNot Nothing Then
                        Dim f = bd.ficheros.First(Function(x) x.idFichero = docPoliSG.idFichero)
                        ' The bytes are cached without setting FicheroModificado_TMP, so
                        ' AntesGuardar does not treat a viewed file as a new attachment.
                        docPoliSG.Fichero_TMP = f.Fichero
                        docPoliSG.NombreFichero = f.NombreFichero
                        Dim NombreFichero As String = tsl5.Utilidades.ObtieneDirectorioAleatorio() + "\" + docPoliSG.NombreFichero
                        tsl5.Utilidades.ByteArrayAFichero(docPoliSG.Fichero_TMP, NombreFichero, True)
                        Process.Start(NombreFichero)
                    End If

                End If


            End If
        Catch ex As Exception
            DXMessageBox.Show(ex.Message, "Error")

        End Try

    End Sub
End Class
