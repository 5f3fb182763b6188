' Lets the user search company files of type 1 and turn them into policy rows for review before
' import. A search filters by company, processed state, creation dates and free text, passes the
' files to ImportaPolizasEIAC and shows the rows in grid gc. The Save button then stores only the
' rows marked Correcto, sends the e-mail summary and can stamp the files as processed or errored.
' The search must run first, because it fills the shared fields bd, rai, fics and FicsErrs that
' saving reads, and it replaces the context that ObtieneBD created.
Imports bd = bdGestionSeltefen.gestionseltefenEntities
Imports DevExpress.Xpf
Imports DevExpress.Xpf.Core
Imports DevExpress.Xpf.Grid
Imports bdGestionSeltefen.EIAC_Polizas
Imports bdGestionSeltefen.Utilidades
Imports FuncionesDinamicas
Imports tsl5.Extensiones.StringExtensions

Partial Public Class ucImportacionPolizas
    Inherits tsWPF.tsUserControl
#Region "Declaraciones"
    Private bd As bdGestionSeltefen.gestionseltefenEntities
    Public Overrides ReadOnly Property idRegistroAplicacionActual As String
        Get
            Return "ImportacionPolizas"
        End Get
    End Property
    Public Overrides ReadOnly Property DescripcionRegistro As String
        Get
            Return "Importación Pólizas"
        End Get
    End Property
    Public Overrides ReadOnly Property NombreTablaBase() As String
        Get
            Return "polizassg"
        End Get
    End Property
    Private CabeceraImpresion As String
    ''' <summary>
    ''' Rows from the last search, shown in gc; set to Nothing after a successful save.
    ''' </summary>
    Private rai As List(Of bdGestionSeltefen.PolizaEIAC_Seltefen)
    ''' <summary>
    ''' Answer from the save dialog, kept so DespuesCancelarGuardar can decide whether to disable
    ''' Save.
    ''' </summary>
    Private resp As MsgBoxResult
    ''' <summary>
    ''' Files handed to ImportaPolizasEIAC with each search; saving stamps FechaError on these when
    ''' the user answers Yes.
    ''' </summary>
    Private FicsErrs As New List(Of bdGestionSeltefen.ficheroscompanias)
    Private fics As List(Of bdGestionSeltefen.ficheroscompanias)
#End Region
    Public Overrides Sub EstableceDataContextSecundarios(Optional Background As Boolean = False)
    End Sub
    Public Overrides Sub EstableceTitulo()
        docpanel.Caption = "Importación de Pólizas"
    End Sub
    Public Overrides Sub Cargado()
        ' Save is shown but stays disabled until a search returns at least one row.
        HabilitarRefresco = False
        With ContenedorAplicacion
            .btGuardar.IsVisible = True
            .btGuardar.IsEnabled = False
        End With
    End Sub
    Public Overrides Function EstableceDCPrincipal(Optional Background As Boolean = False, Optional FuerzaNuevo As Boolean = False,
                                 Optional Refrescar As Boolean = False) As tsWPF.Comun.EstadosAplicacion
        Try
            ' Only companies without FechaBaja are offered, ordered by Codigo.
            ceCompania.ItemsSource = bd.companias.Where(Function(x) x.FechaBaja.HasValue = False).OrderBy(Function(x) x.Codigo).ToList
            cbRamo.ItemsSource = bd.ramos.ToList.OrderBy(Function(x) x.CodigoYDescripcion)
            Return tsWPF.Comun.EstadosAplicacion.Consulta
        Catch ex As Exception
            If DXSplashScreen.IsActive Then DXSplashScreen.Close()
            DXMessageBox.Show(ex.Message, "Error")
            Return tsWPF.Comun.EstadosAplicacion.Consulta
        End Try
    End Function
    Public Overrides Function ObtieneBD() As Object
        bd = bdGestionSeltefen.gestionseltefenEntities.NuevoContextoCE("POLIZASSG|ENTIDADES", False, Nothing, True, Nothing)
        Return bd
    End Function
    Public Overrides Function ObtienePermisos() As tsWPF.Permisos
        Dim p = bdGestionSeltefen.Utilidades.ObtienePermisos(bd, "AP.IMPORTACIONES", dsc.idUsuario)
        ' The screen only imports, so edit, delete and new rights are switched off whatever the
        ' stored permissions say.
        p.Modificar = False
        p.Eliminar = False
        p.Nuevos = False
        Return p
    End Function

    Private Sub ucImportacionPolizas_AntesGuardar(sender As Object, e As DevExpress.Xpf.Bars.ItemClickEventArgs,
                                             ByRef Cancelar As Boolean, ByRef MensajesError As System.Collections.Hashtable,
                                             EliminacionManual As Integer) Handles Me.AntesGuardar
        ' The standard save is always cancelled, because this handler writes the data itself.
        Cancelar = True
        If gc.ItemsSource Is Nothing Then
            DXMessageBox.Show("Primero incorpore algún fichero", "Atención")
            Exit Sub
        End If
        Try
            Dim polizascorrectas As List(Of bdGestionSeltefen.PolizaEIAC_Seltefen) = (From x In rai Where x.Correcto).ToList
            Dim idt As Integer
            Dim Cia As bdGestionSeltefen.companias
            ' Yes imports and then marks the files, No imports without marking them, and Cancel
            ' stops before anything is written.
            resp = DXMessageBox.Show("Atención se van a incorporar " & polizascorrectas.Count.ToString & " pólizas. ¿Desea marcar una vez terminado el proceso los ficheros como procesados?",
                               "Atención", Windows.MessageBoxButton.YesNoCancel)
            If resp = MsgBoxResult.Cancel Then Exit Sub
            Dim polizasincorrectas As List(Of bdGestionSeltefen.PolizaEIAC_Seltefen) = (From x In rai Where x.Correcto = False).ToList
            ' First throws if no enumeration has code CABA.CIE, and the Catch below reports that
            ' error.
            idt = (From X In bd.enumeraciones Where X.Codigo = "CABA.CIE").First.idEnumeracion
            ' The company for the e-mail comes from the first row; rai is not empty here because
            ' Save is only enabled when the search returned rows.
            Dim idcomp As Integer = rai.First.idCompania
            Cia = (From x In bd.companias Where x.idCompania = idcomp).First
            bdGestionSeltefen.EIAC_Polizas.GuardaPolizasEIAC(bd, polizascorrectas, idt)
            bdGestionSeltefen.EIAC_Polizas.GeneraEmailPolizasIncorporadas(Cia, polizascorrectas, polizasincorrectas)
            If resp = MsgBoxResult.Yes Then
                ' Each file from the last search gets FechaProcesado and is saved one by one, so
                ' an exception partway leaves the earlier stamps stored.
                For Each fic In fics
                    fic.FechaProcesado = Now
                    bd.SaveChanges()
                Next
                For Each fic As bdGestionSeltefen.ficheroscompanias In FicsErrs
                    fic.FechaError = Now
                    bd.SaveChanges()
                Next
            End If
            DXMessageBox.Show("Se han incorporado " & polizascorrectas.Count.ToString & " pólizas.", "Incorporación de pólizas")
            ' Clearing the grid and rai means a second Save shows the prompt to load a file first.
            gc.ItemsSource = Nothing
            rai = Nothing
        Catch ex As Exception
            If DXSplashScreen.IsActive Then DXSplashScreen.Close()
            ErrorNoControladoAp(Me, ex)
            DXMessageBox.Show(ex.Message, "Error")
        End Try
    End Sub

    Private Sub tvPolizas_ShowingEditor(sender As Object, e As Grid.ShowingEditorEventArgs) Handles tvPolizas.ShowingEditor
        ' The Correcto flag can only be toggled on rows whose Corregible is True; on other rows
        ' the editor is cancelled.
        If gc.CurrentColumn.FieldName.ToLower = "correcto" Then
            Dim pol As bdGestionSeltefen.PolizaEIAC_Seltefen = gc.GetRow(e.RowHandle)
            If Not pol.Corregible Then
                e.Cancel = True
                e.Handled = True
            End If
        End If
    End Sub
    Private Sub ucImportacionRecibos_DespuesCancelarGuardar(sender As Object, e As DevExpress.Xpf.Bars.ItemClickEventArgs, OpcionGuardado As Integer) Handles Me.DespuesCancelarGuardar
        ' Since every save is cancelled, this runs after each one; Save stays enabled only when
        ' the last dialog answer was Cancel.
        If resp <> MsgBoxResult.Cancel Then ContenedorAplicacion.btGuardar.IsEnabled = False
    End Sub

    Private Sub gc_AntesExportar(gc As tsWPF.tsGridControl, ByRef Cancelar As Boolean) Handles gc.AntesExportar
        Me.gc.PropiedadesTSGC.CabeceraImpresion = CabeceraImpresion
    End Sub
    Private Sub cbSoloNoProcesados_Checked(sender As Object, e As RoutedEventArgs)
        ' Unprocessed files are listed with no date limit.
        teFechaInicio.EditValue = Nothing
        teFechaFin.EditValue = Nothing
    End Sub
    Private Sub cbSoloNoProcesados_Unchecked(sender As Object, e As RoutedEventArgs)
        ' Unchecking restores the default window of the last 60 days.
        teFechaInicio.EditValue = Today.AddDays(-60)
        teFechaFin.EditValue = Today
    End Sub
    Private Sub btBuscar_Click(sender As Object, e As RoutedEventArgs)
        Try
            Dim fi As Nullable(Of Date)
            Dim ff As Nullable(Of Date)
            ' Each search opens a new context, so the rows, files and later saves all use this
            ' one.
            bd = bdGestionSeltefen.gestionseltefenEntities.NuevoContexto(False, False, True, Nothing, True, Nothing)
            ' The local fics shadows the field; Me.fics receives the final list below.
            Dim fics As IQueryable(Of bdGestionSeltefen.ficheroscompanias)
            Dim idCia As Integer
            If ceCompania.EditValue Is Nothing Then
                CabeceraImpresion = "Importación de pólizas de todas las compañías" & Now.ToShortDateString
                fics = bd.ficheroscompanias.Where(Function(x) x.Tipo = 1)
            Else
                idCia = ceCompania.EditValue
                Dim cia As bdGestionSeltefen.companias = (From x In bd.companias Where x.idCompania = idCia).First
                CabeceraImpresion = "Importación de pólizas de " & cia.Nombre & Now.ToShortDateString
                fics = bd.ficheroscompanias.Where(Function(x) x.Tipo = 1 AndAlso x.idCompania = idCia)
            End If
            Dim busq As String = teBusqueda.EditText.NothingAVacio
            If cbSoloNoProcesados.IsChecked Then
                ' A file counts as unprocessed only when both FechaProcesado and FechaError are
                ' empty.
                fics = fics.Where(Function(x) x.FechaProcesado = Nothing And x.FechaError = Nothing)
            End If
            fi = teFechaInicio.EditValue
            ff = teFechaFin.EditValue
            If fi IsNot Nothing Then fics = fics.Where(Function(x) CType(x.FechaCreacion, Nullable(Of Date)) >= fi)
            If ff IsNot Nothing Then
                ' One day is added and compared with <, so the whole end day is included; an end
                ' of 10 March keeps files created up to 10 March 23:59 and drops 11 March 00:00.
                ff = ff.Value.AddDays(1)
                fics = fics.Where(Function(x) CType(x.FechaCreacion, Nullable(Of Date)) < ff)
            End If
            ' Files are sorted by creation date before import, and this same list is what saving
            ' later stamps as processed.
            Me.fics = fics.OrderBy(Function(x) x.FechaCreacion).ToList

            rai = bdGestionSeltefen.EIAC_Polizas.ImportaPolizasEIAC(bd, True, Me.fics, busq, FicsErrs)
            gc.ItemsSource = rai
            ' Save is enabled only when the import produced rows.
            ContenedorAplicacion.btGuardar.IsEnabled = rai.Count > 0
        Catch ex As Exception
            ErrorNoControladoAp(Me, ex)
            DXMessageBox.Show(ex.Message, "Error")
        End Try
    End Sub
    Private Sub ucImportacionPolizas_Enlazar(Celda As EditGridCellData, Defecto As Boolean) Handles Me.Enlazar
        ' Opens the stored policy that matches the current grid row, if one exists.
        If gc.CurrentItem Is Nothing Then Exit Sub
        Dim numpol As String = CType(gc.CurrentItem, bdGestionSeltefen.PolizaEIAC_Seltefen).NumeroPoliza
        Dim idCia As Integer = CType(gc.CurrentItem, bdGestionSeltefen.PolizaEIAC_Seltefen).idCompania
        ' A policy number can have several supplements, so the one with the highest
        ' NumeroSuplemento is opened; if none is stored, nothing opens.
        Dim pol As bdGestionSeltefen.polizassg = (From x In bd.polizassg Where x.NumeroPoliza = numpol And x.idCompania = idCia).OrderByDescending(Function(x) x.NumeroSuplemento).FirstOrDefault
        If pol Is Nothing Then Exit Sub
        AbrirAp(New ucPolizaSG(pol.idPoliza, Nothing, Nothing), "")
    End Sub
End Class
