' Handles the receipt editor's grid and form events. It limits which management rows can be edited
' and seeds new ones, blocks deletion of invoiced receipts, and lets the user pick an agent from a
' search dialog, also with F6. The save handlers close the splash screen kept open while saving;
' after a successful save they keep the receipt id, make any pending CIA payment entry and reload
' the control. The alert text block is captured on its first Loaded event, and EstableceAlerta
' does nothing until then.
Imports bdGestionSeltefen
Imports tsWPF
Imports DevExpress.Xpf.Core
Imports DevExpress.Xpf.Editors
Imports DevExpress.Xpf.Bars
Imports DevExpress.Xpf.Grid
Imports System.Windows.Media.Animation
Partial Public Class ucRecibo
    Inherits tsWPF.tsUserControl


    Private Sub tvGestiones_ShowingEditor(sender As Object, e As DevExpress.Xpf.Grid.ShowingEditorEventArgs) Handles tvGestiones.ShowingEditor
        Dim fila As gestionesrecibos = CType(gcGestiones.GetRow(e.RowHandle), gestionesrecibos)

        ' Only Comentario and Alta rows stay fully editable; any other type may still edit the
        ' "ficheros.NombreFichero" column. When no row object is found, editing is allowed.
        If If(fila Is Nothing,
                      False,
                      fila.Tipo <> TipoGestionEnum.Comentario AndAlso fila.Tipo <> TipoGestionEnum.Alta
                      ) AndAlso e.Column.FieldName <> "ficheros.NombreFichero" Then
            e.Cancel = True : e.Handled = True
        End If
    End Sub


    Private Sub tvGestiones_InitNewRow(sender As Object, e As DevExpress.Xpf.Grid.InitNewRowEventArgs) Handles tvGestiones.InitNewRow
        ' The date comes from the database clock, not the local one. The Comentario type keeps new
        ' rows editable under the ShowingEditor rule.
        gcGestiones.SetCellValue(e.RowHandle, "Fecha", Utilidades.AhoraMysql(bd))

        gcGestiones.SetCellValue(e.RowHandle, "Tipo", TipoGestionEnum.Comentario)
    End Sub

    Private Sub ucRecibo_AntesEliminar(sender As Object, e As ItemClickEventArgs, ByRef Cancelar As Boolean, ByRef MensajesError As Hashtable, ByRef OmitirPreguntaContinuar As Boolean) Handles Me.AntesEliminar
        Dim m As New Hashtable

        ' Any invoicing date blocks deletion, whatever its value.
        If ra.FechaFacturacion.HasValue Then m.Add("Almacenar-RECIBOFACTURADO", "No se puede eliminar un Recibo Facturado")

        ' With no errors, MensajesError and Cancelar keep the values the caller passed in.
        If m.Count > 0 Then
            MensajesError = m
            Cancelar = True
        End If

    End Sub

    Private Sub btBuscarAgente_Click(sender As Object, e As Windows.RoutedEventArgs)
        ' Opens the dialog only when the combo is enabled and editable, so F6 on a read-only form
        ' does nothing.
        If cbAgente.IsEnabled And Not cbAgente.IsReadOnly Then
            Dim dx As New dxwAgentes(bd)
            If dx.ShowDialog Then
                ' First throws if the chosen id is not in bd.agentes; the exception is not caught
                ' here.
                ra.agentes = bd.agentes.First(Function(x) x.idAgente = dx.idAgente)
                ra.idAgente_Nulable = dx.idAgente
                ' Changing the agent clears the subagent and its shown name before the combo is
                ' revalidated and the amounts are recalculated.
                ra.idSubagente = Nothing
                ra.subagentes = Nothing
                ra.RefrescaNombreSubAgente()
                FuerzaValidarControl(cbAgente)
                RecalculaDatosEconomicos(True)
            End If
        End If
    End Sub

    Private Sub cbAgente_PreviewKeyDown(sender As Object, e As Windows.Input.KeyEventArgs) Handles cbAgente.PreviewKeyDown
        ' The click handler ignores its arguments, so Nothing is passed.
        If e.Key = Windows.Input.Key.F6 Then btBuscarAgente_Click(Nothing, Nothing)
    End Sub

    Private Sub btSubagente_PreviewKeyDown(sender As Object, e As Windows.Input.KeyEventArgs) Handles btSubagente.PreviewKeyDown
        If e.Key = Windows.Input.Key.F6 Then btBuscarSubAgente_Click(Nothing, Nothing)
    End Sub

    Private Sub ucRecibo_DespuesCancelarGuardar(sender As Object, e As ItemClickEventArgs, OpcionGuardado As Integer) Handles Me.DespuesCancelarGuardar
        If DXSplashScreen.IsActive Then DXSplashScreen.Close()
    End Sub

    Private Sub ucRecibo_DespuesGuardar(sender As Object, e As ItemClickEventArgs, OpcionGuardado As Integer) Handles Me.DespuesGuardar
        _idRecibo = ra.idRecibo
        ' AntesGuardar leaves the splash open for the save and sets GenerarAsientoPagoCIA when an invoiced
        ' CIA/FAE receipt got its payment date; its entry is made now, silently if it already exists.
        If DXSplashScreen.IsActive Then DXSplashScreen.Close()
        If GenerarAsientoPagoCIA AndAlso ra.FechaFacturacion IsNot Nothing Then GeneraApunteCobradoEnCiaYaFacturado(False)
        ' Reset even when no entry was made, so the flag never carries over to a later save.
        GenerarAsientoPagoCIA = False
        ' Reloaded as the stored receipt (Edicion), the state AntesGuardar compares against on the next save.
        RefrescaUC(False, False)
    End Sub

    Private Sub TbAlerta_Loaded(sender As Object, e As Windows.RoutedEventArgs)
        Try
            If tbAlerta Is Nothing Then
                ' Only the first Loaded sender is kept; later Loaded events leave the field
                ' unchanged.
                tbAlerta = sender
                Me.EstableceAlerta()
            End If
        Catch ex As Exception
            ErrorNoControladoAp(Me, ex)
            DXMessageBox.Show(ex.Message, "Error")
        End Try
    End Sub
    Private Sub EstableceAlerta()
        Try
            If tbAlerta IsNot Nothing Then
                ' Missing or empty notices hide the block; Hidden keeps its layout space.
                If ra.polizassg IsNot Nothing AndAlso ra.polizassg.AvisosEntidades <> "" Then
                    tbAlerta.Visibility = Windows.Visibility.Visible
                    Dim t As String = ra.polizassg.AvisosEntidades
                    tbAlerta.Text = "Atención: " & ra.polizassg.AvisosEntidades

                    ' FindResource throws if "sbBlink" is not found; the Catch below logs the
                    ' error and shows its message.
                    Dim sbBlink As Storyboard = CType(FindResource("sbBlink"), Storyboard)
                    Storyboard.SetTarget(sbBlink, tbAlerta)
                    BeginStoryboard(sbBlink)
                Else
                    tbAlerta.Visibility = Windows.Visibility.Hidden
                End If
            End If
        Catch ex As Exception
            ErrorNoControladoAp(Me, ex)
            DXMessageBox.Show(ex.Message, "Error")
        End Try
    End Sub
End Class
