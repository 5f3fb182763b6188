' Loads the receipt files that companies sent, shows the receipts read from them in a grid for
' review, and then saves the rows marked correct. The search button selects the files and fills
' rai, recsdup, recsanu and fics. The save hook and actions 3 and 4 then work on those lists, so a
' search has to run before either of them. bdap serves the company list and permissions, while
' bdinc is replaced by each search and by each bulk action. The framework's own save is always
' cancelled, and resp passes the answer given in the save dialog to DespuesCancelarGuardar, which
' decides whether Guardar stays enabled.
Imports System.Data.Entity
Imports System.Windows
Imports bdGestionSeltefen
Imports bdGestionSeltefen.gestionseltefenEntities
Imports tsl5.FuncionesGlobales
Imports tsWPF
Imports tsWPF.Comun
Imports tsWPF.FuncionesGlobales
Imports tsWPF.FuncionesGlobalesWPF
Imports DevExpress.Xpf.Bars
Imports DevExpress.Xpf.Core
Imports System.ComponentModel
Imports DevExpress.Data
Imports DevExpress.Xpf.Grid
Imports tsl5.Extensiones.StringExtensions

Public Class ucImportacionRecibos
    Inherits tsUserControl

    ''' <summary>
    ''' Context built in ObtieneBD and tagged with OtrosDatos; it is used only for the company combo
    ''' and for permission checks.
    ''' </summary>
    Dim bdap As gestionseltefenEntities
    ''' <summary>
    ''' Context replaced by every search and by actions 3 and 4; Enlazar and the save use whichever
    ''' one was created last.
    ''' </summary>
    Dim bdinc As gestionseltefenEntities
    ''' <summary>
    ''' Print header built at search time with today's date, then copied to the grid just before an
    ''' export.
    ''' </summary>
    Dim CabeceraImpresion As String

    ''' <summary>
    ''' Rows from the last search, and the same list instance given to gc.ItemsSource, so any change
    ''' made in the grid changes these objects; it is set to Nothing after a completed save.
    ''' </summary>
    Dim rai As List(Of ReciboAIncorporar)
    ''' <summary>
    ''' Receipt codes passed as a new empty list to the import on every search; action 3 deletes one
    ''' stored receipt per code it holds.
    ''' </summary>
    Dim recsdup As List(Of String)
    ''' <summary>
    ''' Codes handed to the import in the same way; action 4 retires these receipts, and the save
    ''' counts matching rows as cancelled.
    ''' </summary>
    Dim recsanu As List(Of String)
    Dim recsactu As List(Of String)
    Private resp As MsgBoxResult
    ''' <summary>
    ''' Files picked by the last search; the save passes them on only when the user answers Yes in
    ''' the save dialog.
    ''' </summary>
    Dim fics As List(Of ficheroscompanias)


    'Propiedades obligatorias de rellenar
    Public Overrides ReadOnly Property idRegistroAplicacionActual As String
        Get
            Return "ImportacionRecibos"
        End Get
    End Property
    Public Overrides ReadOnly Property DescripcionRegistro As String
        Get
            Return "Importación Recibos"
        End Get
    End Property
    Public Overrides ReadOnly Property NombreTablaBase As String
        Get
            Return "recibos"
        End Get
    End Property

    'Procedimiento que establece el datacontext de las tablas secuandarias que se utilizaran en la aplicacion
    Public Overrides Sub EstableceDataContextSecundarios(Optional ByVal Background As Boolean = False)
    End Sub


    Public Overrides Sub EstableceTitulo()
        Me.docpanel.Caption = "Importación de Recibos"
    End Sub

    ''' <summary>
    ''' Guardar is shown but starts disabled, and only a search that returns rows enables it.
    ''' </summary>
    Public Overrides Sub Cargado()
        HabilitarRefresco = False
        ContenedorAplicacion.btGuardar.IsVisible = True
        ContenedorAplicacion.btGuardar.IsEnabled = False

    End Sub


    ''' <summary>
    ''' Loads active companies (no FechaBaja) ordered by Codigo. It builds the action list only
    ''' while cbAcciones has no source, so it is built once; actions 1 and 2 are always offered.
    ''' Always returns SoloLectura, whether or not an error occurs.
    ''' </summary>
    Public Overrides Function EstableceDCPrincipal(Optional ByVal Background As Boolean = False, Optional ByVal FuerzaNuevo As Boolean = False, Optional ByVal Refrescar As Boolean = False) As EstadosAplicacion
        Try
            ceCompania.ItemsSource = bdap.companias.Where(Function(x) x.FechaBaja.HasValue = False).OrderBy(Function(x) x.Codigo).ToList

            If ContenedorAplicacion.cbAcciones.ItemsSource Is Nothing Then
                Dim lstacc As New List(Of Accion)
                lstacc.Add(New Accion() With {.idAccion = 1, .Descripcion = "MARCAR TODOS LOS RECIBOS COMO INCORRECTOS"})
                ContenedorAplicacion.cbAcciones.ItemsSource = lstacc
                lstacc.Add(New Accion() With {.idAccion = 2, .Descripcion = "MARCAR TODOS LOS RECIBOS CORREGIBLES COMO CORRECTOS"})
                ContenedorAplicacion.cbAcciones.ItemsSource = lstacc
                ' Each of the two AP.CONTABILIDAD checks adds one action when Consultar is
                ' granted, so a user with that permission sees four actions, with action 1
                ' preselected.
                If Utilidades.ObtienePermisos(bdap, "AP.CONTABILIDAD", Utilidades.dsc.idUsuario).Consultar = True Then
                    ContenedorAplicacion.beAcciones.EditValue = lstacc.First.idAccion

                    lstacc.Add(New Accion() With {.idAccion = 3, .Descripcion = "ELIMINA RECIBOS DUPLICADOS (MISMO EFECTO Y VENCIMIENTO)"})
                    ContenedorAplicacion.cbAcciones.ItemsSource = lstacc
                End If
                If Utilidades.ObtienePermisos(bdap, "AP.CONTABILIDAD", Utilidades.dsc.idUsuario).Consultar = True Then
                    ContenedorAplicacion.beAcciones.EditValue = lstacc.First.idAccion

                    lstacc.Add(New Accion() With {.idAccion = 4, .Descripcion = "MARCA RECIBOS ANULADOS EN LA CIA COMO BAJA"})
                    ContenedorAplicacion.cbAcciones.ItemsSource = lstacc
                End If
            End If
            Return EstadosAplicacion.SoloLectura
        Catch ex As Exception
            ErrorNoControladoAp(Me, ex)
            If DXSplashScreen.IsActive Then DXSplashScreen.Close()
            DXMessageBox.Show(ex.Message, "Error")
            Return EstadosAplicacion.SoloLectura
        End Try

    End Function

    ''' <summary>
    ''' The tag set here is also set on every bdinc this control creates.
    ''' </summary>
    Public Overrides Function ObtieneBD() As Object
        bdap = gestionseltefenEntities.NuevoContexto()
        bdap.OtrosDatos = "INCORPORACION_RECIBOS_EIAC"
        Return bdap
    End Function

    ''' <summary>
    ''' Permissions come from AP.IMPORTACIONES, with modify, delete and new always turned off
    ''' whatever the stored rights are.
    ''' </summary>
    Public Overrides Function ObtienePermisos() As tsWPF.Permisos
        Dim Pers As tsWPF.Permisos = Utilidades.ObtienePermisos(bdap, "AP.IMPORTACIONES", Utilidades.dsc.idUsuario)
        Pers.Modificar = False
        Pers.Eliminar = False
        Pers.Nuevos = False
        Return Pers

    End Function

    'Control Especifico

    Private Sub ucImportacionRecibos_EjecutarAccion(sender As Object, e As ItemClickEventArgs, idAccion As Integer) Handles Me.EjecutarAccion
        Try
            ' Actions 1 and 2 only change flags in memory; actions 3 and 4 write to the database
            ' straight away, one record at a time.
            Select Case idAccion
                Case 1 'MARCAR TODOS LOS RECIBOS COMO INCORRECTOS"
                    If gc.ItemsSource IsNot Nothing Then
                        ' The cast assumes the grid still holds the list set by the search; if the
                        ' grid was cleared, the Nothing check skips the loop and only the refresh
                        ' runs.
                        For Each r As ReciboAIncorporar In CType(gc.ItemsSource, List(Of ReciboAIncorporar)).Where(Function(x) x.Correcto).ToList
                            r.Correcto = False
                        Next
                    End If
                    gc.RefreshData()
                Case 2 'MARCAR TODOS LOS RECIBOS CORREGIBLES COMO CORRECTOS"
                    If gc.ItemsSource IsNot Nothing Then
                        ' Only rows that are not yet correct but are marked correctable change:
                        ' Correcto False with Corregible True becomes True, and rows with
                        ' Corregible False are left as they are.
                        For Each r As ReciboAIncorporar In CType(gc.ItemsSource, List(Of ReciboAIncorporar)).Where(Function(x) Not x.Correcto And x.Corregible).ToList
                            r.Correcto = True
                        Next
                    End If
                    gc.RefreshData()
                Case 3 'ELIMINAR Recibos Duplicados
                    Try
                        If recsdup IsNot Nothing AndAlso recsdup.Count > 0 Then
                            If DXMessageBox.Show("¿Está seguro de querer eliminar " & recsdup.Count.ToString & " recibos?", "Atención", MessageBoxButton.YesNo) = MessageBoxResult.Yes Then
                                If Not DXSplashScreen.IsActive Then DXSplashScreen.Show(Of SplashScreenJalberen)()
                                ' A fresh context replaces the search one, so a later Enlazar or
                                ' save uses this context instead.
                                bdinc = NuevoContexto()
                                bdinc.OtrosDatos = "INCORPORACION_RECIBOS_EIAC"
                                Dim cont As Integer = 0
                                For Each rd In recsdup
                                    cont += 1
                                    DXSplashScreen.SetState("Eliminando Recibo " & (cont).ToString & " de " & recsdup.Count)
                                    ' First throws when a code is no longer found. Because
                                    ' SaveChanges runs after each delete, with five codes and the
                                    ' third missing, two receipts stay deleted and the error is
                                    ' shown for the rest.
                                    bdinc.DeleteObject(bdinc.recibos.First(Function(x) x.CodigoRecibo = rd))
                                    bdinc.SaveChanges()
                                Next

                                ' Emptying the grid makes the save refuse to run until a new
                                ' search is done.
                                gc.ItemsSource = Nothing
                                DXSplashScreen.Close()
                            End If
                        Else
                            DXMessageBox.Show("No existen recibos duplicados que eliminar", "Atención")
                        End If
                    Catch ex As Exception
                        ErrorNoControladoAp(Me, ex)
                        If DXSplashScreen.IsActive Then DXSplashScreen.Close()
                        DXMessageBox.Show(ex.Message, "Error")
                    End Try
                Case 4 'ELIMINAR Recibos ANULADOS

                    Try
                        If recsanu IsNot Nothing AndAlso recsanu.Count > 0 Then
                            If DXMessageBox.Show("¿Está seguro de querer dar de baja " & recsanu.Count.ToString & " recibos?", "Atención", MessageBoxButton.YesNo) = MessageBoxResult.Yes Then
                                If Not DXSplashScreen.IsActive Then DXSplashScreen.Show(Of SplashScreenJalberen)()
                                bdinc = NuevoContexto()
                                bdinc.OtrosDatos = "INCORPORACION_RECIBOS_EIAC"
                                Dim cont As Integer = 0
                                ' The cause of cancellation is looked up by enumeration code
                                ' before any change, so if it is missing the error occurs with
                                ' nothing written.
                                Dim idccia As Integer = bdinc.enumeraciones.First(Function(X) X.Codigo = "CABA.CIE").idEnumeracion
                                For Each rd In recsanu
                                    cont += 1
                                    DXSplashScreen.SetState("Anulando Recibo " & (cont).ToString & " de " & recsanu.Count)
                                    ' Unlike action 3, codes that are not found are skipped
                                    ' silently here instead of stopping the loop.
                                    Dim rec As recibos = bdinc.recibos.FirstOrDefault(Function(x) x.CodigoRecibo = rd)
                                    If rec IsNot Nothing Then
                                        rec.FechaBaja = Now
                                        rec.idCausaBaja = idccia
                                        bdinc.SaveChanges()
                                    End If
                                Next
                                gc.ItemsSource = Nothing
                                DXSplashScreen.Close()
                            End If
                        Else
                            DXMessageBox.Show("No existen recibos anulados que marcar", "Atención")
                        End If
                    Catch ex As Exception
                        ErrorNoControladoAp(Me, ex)
                        If DXSplashScreen.IsActive Then DXSplashScreen.Close()
                        DXMessageBox.Show(ex.Message, "Error")
                    End Try
            End Select
        Catch ex As Exception
            ErrorNoControladoAp(Me, ex)
            DXMessageBox.Show(ex.Message, "Error")
        End Try
    End Sub

    ''' <summary>
    ''' Opens the policy of the current grid row. The company is matched by Código_Cia against
    ''' Codigo (as Double), then the policy with that number and company and the highest
    ''' NumeroSuplemento is chosen. It relies on bdinc from an earlier search or action.
    ''' </summary>
    Private Sub ucImportacionRecibos_Enlazar(Celda As EditGridCellData, Defecto As Boolean) Handles Me.Enlazar
        Try
            Dim numpol As String = CType(gc.CurrentItem, ReciboAIncorporar).Número_Póliza
            Dim idcia As Integer = CInt(CType(gc.CurrentItem, ReciboAIncorporar).Código_Cia)
            Dim cia As companias = bdinc.companias.First(Function(x) x.Codigo = CDbl(idcia))
            Dim poliza As polizassg = bdinc.polizassg.OrderByDescending(Function(x) x.NumeroSuplemento).FirstOrDefault(Function(x) x.NumeroPoliza = numpol And x.idCompania = cia.idCompania)
            If poliza IsNot Nothing Then
                AbrirAp(New ucPolizaSG(poliza.idPoliza))
            Else
                DXMessageBox.Show("No existe la póliza seleccionada", "Atención")
            End If
        Catch ex As Exception
            ErrorNoControladoAp(Me, ex)
            DXMessageBox.Show(ex.Message, "Error")
        End Try
    End Sub

    Private Sub ucImportacionRecibos_AntesGuardar(sender As Object, e As ItemClickEventArgs, ByRef Cancelar As Boolean, ByRef MensajesError As Hashtable, EliminacionManual As Integer) Handles Me.AntesGuardar
        ' Setting Cancelar first means the framework never saves by itself; everything written
        ' happens inside this handler.
        Cancelar = True
        'Cancelar al gudargar automaticamente ´por ser control de sólo lectura
        If gc.ItemsSource Is Nothing Then
            DXMessageBox.Show("Primero incorpore algún fichero", "Atención")
        Else

            Try
                ' Only rows marked correct are saved, whatever other flags they carry.
                Dim rnewinc As List(Of ReciboAIncorporar) = (From c As ReciboAIncorporar In rai Where c.Correcto = True).ToList 'filtrar los correctos
                ' Groups the correct rows by receipt code; for example, two correct rows with code
                ' R1 block the whole save, and resp becomes Cancel so Guardar stays enabled.
                Dim dups = rnewinc.GroupBy(Function(x) x.Código_Recibo).Where(Function(x) x.Count > 1).ToList
                If dups.Count > 0 Then
                    resp = MsgBoxResult.Cancel
                    Dim codigosDuplicados As String = ""
                    For Each d In dups
                        codigosDuplicados += d.First.Código_Recibo & vbNewLine
                    Next
                    DXMessageBox.Show("Los siguientes recibos están duplicados. Desmarque alguno e inténtelo de nuevo." & vbNewLine & codigosDuplicados, "Atención")
                Else

                    ' Rows count as cancelled when their code is in recsanu, whether or not they
                    ' are marked correct; rows that are neither correct nor cancelled are used
                    ' only for the email.
                    Dim reanu As List(Of ReciboAIncorporar) = (From c As ReciboAIncorporar In rai Where recsanu.Contains(c.Código_Recibo)).ToList
                    Dim reincor As List(Of ReciboAIncorporar) = (From c As ReciboAIncorporar In rai Where Not c.Correcto And Not recsanu.Contains(c.Código_Recibo)).ToList 'filtrar los no correctos
                    Dim reactualizados As List(Of ReciboAIncorporar) = (From c As ReciboAIncorporar In rai Where c.Actualizado = True).ToList
                    Dim reparcialpagados As List(Of ReciboAIncorporar) = (From c As ReciboAIncorporar In rai Where c.PagadoEnCia = True).ToList
                    ' Yes passes fics so the save receives the files, No passes Nothing, and
                    ' Cancel writes nothing and keeps Guardar enabled.
                    resp = DXMessageBox.Show("Atención se van a incorporar " & rnewinc.Count.ToString & " recibos y se van a marcar como anulados " & reanu.Count.ToString & " recibos. ¿Desea marcar una vez terminado el proceso los ficheros como procesados?", "Atención", MessageBoxButton.YesNoCancel)
                    If resp <> MsgBoxResult.Cancel Then
                        ' Commission tables and the DUR enumerations are loaded into memory once
                        ' and handed to the save.
                        Dim listacom As List(Of comisionescompanias) = bdinc.comisionescompanias.ToList
                        Dim listacomag As List(Of comisionesagentes) = bdinc.comisionesagentes.ToList
                        Dim lprecibo As List(Of enumeraciones) = bdinc.enumeraciones.Where(Function(x) x.gruposenumeraciones.Grupo = "DUR").ToList
                        If resp = MsgBoxResult.Yes Then
                            bdGestionSeltefen.recibos.GuardaRecibosEIAC(bdinc, rnewinc, recsanu, reactualizados, reparcialpagados, True, fics, listacom, listacomag, lprecibo)
                        Else
                            bdGestionSeltefen.recibos.GuardaRecibosEIAC(bdinc, rnewinc, recsanu, reactualizados, reparcialpagados, True, Nothing, listacom, listacomag, lprecibo)
                        End If
                        ' The email is built only after GuardaRecibosEIAC returns; if that call
                        ' throws, the catch below shows the error and no email is built.
                        bdGestionSeltefen.recibos.GeneraEmailRecibosIncorporados(rnewinc, reanu, reincor, reactualizados, reparcialpagados)
                        DXMessageBox.Show("Se han incorporado " & rnewinc.Count.ToString & " recibos, y se han anulado " & reanu.Count.ToString & " recibos.", "Incorporación de recibos")
                        ' Clearing the grid and rai means a second save shows the "incorporate a
                        ' file first" message.
                        gc.ItemsSource = Nothing
                        rai = Nothing
                    End If
                End If
            Catch ex As Exception

                If DXSplashScreen.IsActive Then DXSplashScreen.Close()
                ErrorNoControladoAp(Me, ex)
                DXMessageBox.Show(ex.Message, "Error")
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Blocks editing of the Correcto cell on rows where Corregible is False; other columns are not
    ''' affected here.
    ''' </summary>
    Private Sub tvRecibos_ShowingEditor(sender As Object, e As ShowingEditorEventArgs) Handles tvRecibos.ShowingEditor
        Select Case gc.CurrentColumn.FieldName.ToLower
            Case "correcto"
                Dim recibo As ReciboAIncorporar = gc.GetRow(e.RowHandle)
                If recibo.Corregible = False Then
                    e.Cancel = True
                    e.Handled = True
                End If
        End Select
    End Sub

    Private Sub ucImportacionRecibos_DespuesCancelarGuardar(sender As Object, e As ItemClickEventArgs, OpcionGuardado As Integer) Handles Me.DespuesCancelarGuardar
        ' resp holds the answer from the last save dialog, or Cancel when duplicates refused the
        ' save. Guardar stays enabled only when that dialog was cancelled, so the same rows can be
        ' saved later.
        If resp <> MsgBoxResult.Cancel Then
            ContenedorAplicacion.btGuardar.IsEnabled = False
        End If
    End Sub

    Private Sub gc_AntesExportar(gc As tsGridControl, ByRef Cancelar As Boolean) Handles gc.AntesExportar
        Me.gc.PropiedadesTSGC.CabeceraImpresion = CabeceraImpresion
    End Sub

    ''' <summary>
    ''' Only-unprocessed searches ignore the dates, so the date range is cleared.
    ''' </summary>
    Private Sub cbSoloNoProcesados_Checked(sender As Object, e As RoutedEventArgs)
        teFechaInicio.EditValue = Nothing
        teFechaFin.EditValue = Nothing
    End Sub

    Private Sub cbSoloNoProcesados_Unchecked(sender As Object, e As RoutedEventArgs)
        ' Unchecking restores a default range that runs from 60 days before today up to today.
        teFechaInicio.EditValue = Today.AddDays(-60)
        teFechaFin.EditValue = Today
    End Sub


    ''' <summary>
    ''' Builds the file list from the filters, reads receipts from those files, and resets the lists
    ''' that actions and the save use later.
    ''' </summary>
    Private Sub btBuscar_Click(sender As Object, e As RoutedEventArgs)
        Try
            bdinc = NuevoContexto(True)
            bdinc.OtrosDatos = "INCORPORACION_RECIBOS_EIAC"
            Dim idcia As Integer?
            Dim cia As companias = Nothing
            If ceCompania.EditValue IsNot Nothing Then
                idcia = CInt(ceCompania.EditValue)
                ' First throws if the chosen id has no company row, and the catch below reports
                ' it.
                cia = bdinc.companias.First(Function(x) x.idCompania = idcia)
            End If
            CabeceraImpresion = "Importación de ficheros de recibos de Compañías" & Now.ToShortDateString
            recsdup = New List(Of String) 'recibos duplicados (no sé que hacer con ellos)
            recsanu = New List(Of String) 'recibos anulados
            recsactu = New List(Of String) 'recibos actualizados
            ' Only files whose Tipo equals one of these two values are considered in either
            ' branch.
            Dim ticoficheroentrada As Integer = 2
            Dim ticficheroentradasimulación As Integer = 12
            Dim criterioperiodo As String
            ' The search text, with Nothing turned into an empty string, is passed to the import
            ' as the period criterion.
            criterioperiodo = tsl5.Extensiones.StringExtensions.NothingAVacio(teBusqueda.EditText)
            If cbSoloNoProcesados.IsChecked Then
                If idcia IsNot Nothing Then
                    ' Unprocessed means neither FechaProcesado nor FechaError is set. These files
                    ' are ordered by FechaCreacion, while the date-range branch applies no
                    ' ordering.
                    fics = bdinc.ficheroscompanias.Where(Function(x) x.FechaProcesado = Nothing And x.FechaError = Nothing And x.idCompania = idcia And ((x.Tipo = ticoficheroentrada) Or (x.Tipo = ticficheroentradasimulación))).OrderBy(Function(x) x.FechaCreacion).ToList
                Else
                    fics = bdinc.ficheroscompanias.Where(Function(x) x.FechaProcesado = Nothing And x.FechaError = Nothing And ((x.Tipo = ticoficheroentrada) Or (x.Tipo = ticficheroentradasimulación))).OrderBy(Function(x) x.FechaCreacion).ToList
                End If
            Else
                Dim fichi As Nullable(Of Date) = CType(teFechaInicio.EditValue, Nullable(Of DateTime))
                Dim fichf As Nullable(Of Date) = CType(teFechaFin.EditValue, Nullable(Of DateTime))
                Dim consulta As IQueryable(Of ficheroscompanias)
                If idcia IsNot Nothing Then
                    consulta = bdinc.ficheroscompanias.Where(Function(x) ((x.Tipo = ticoficheroentrada) Or (x.Tipo = ticficheroentradasimulación)) And x.idCompania = idcia)
                Else
                    consulta = bdinc.ficheroscompanias.Where(Function(x) ((x.Tipo = ticoficheroentrada) Or (x.Tipo = ticficheroentradasimulación)))
                End If

                If fichi.HasValue Then consulta = consulta.Where(Function(x) x.FechaCreacion >= fichi)
                If fichf.HasValue Then
                    ' With an end date of the 31st, the filter becomes before the 1st of the next
                    ' month, so files created at any time on the 31st are included.
                    fichf = fichf.Value.AddDays(1) ' Si hay fecha de fin, se añade un día más para cubrir todo el último día
                    consulta = consulta.Where(Function(x) x.FechaCreacion < fichf)
                End If
                fics = consulta.ToList
            End If

            ' The flag arguments stay fixed on every search, and the three lists created above are
            ' handed to the import.
            rai = bdGestionSeltefen.recibos.ImportaRecibosFicsCias(bdinc, fics, criterioperiodo, True, False, False, recsdup, recsanu, Nothing)
            gc.ItemsSource = rai
            ' Guardar is enabled only when at least one row was read, so an empty result leaves
            ' nothing to save.
            If rai.Count > 0 Then
                ContenedorAplicacion.btGuardar.IsEnabled = True
            Else
                ContenedorAplicacion.btGuardar.IsEnabled = False
            End If
        Catch ex As Exception
            ErrorNoControladoAp(Me, ex)
            DXMessageBox.Show(ex.Message, "Error")
        End Try
    End Sub


End Class
