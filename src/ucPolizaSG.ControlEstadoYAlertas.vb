' Reacts to edits on the policy held in `ra` and keeps its dependent fields consistent, using `bd`
' for lookups of enumerations, agents, subagents and templates. It also blocks invalid choices and
' validates grid cells, and restricts which management rows can be edited. Agent selection,
' generic document printing and a blinking warning text live here too. Printing saves pending
' changes first whenever the save button is enabled. The warning can only be shown after its text
' block has loaded and been cached in `tbAlerta`.
Imports System.Linq
Imports bdGestionSeltefen
Imports DevExpress.Xpf.Core
Imports DevExpress.Xpf.Docking
Imports DevExpress.Xpf.Grid
Imports tsl5.Extensiones
Imports tsWPF
Imports tsWPF.Extensiones
Imports AccesoWSZurichDocumentos.Codigos

Partial Public Class ucPolizaSG
    Inherits tsWPF.tsUserControl

    ' UI VARIABLES

#Region " State control "

    Private Sub apCL_CampoActualizado(sender As Object, e As System.Windows.Data.DataTransferEventArgs) Handles Me.CampoActualizado
        ' The sender's parent is read late-bound to obtain its `PropiedadesTS`; when that is
        ' Nothing, no field-specific reaction runs. Field names are compared in lower case.
        Dim ps As tsWPF.PropiedadesTS = CType(sender.parent.propiedadests, tsWPF.PropiedadesTS)
        If ps IsNot Nothing Then
            Select Case ps.NombreCampo.ToLower

                Case "idagente_nulable"
                    'Eliminamos el subagente
                    ra.idSubAgente = Nothing
                    ' Both the id and the navigation value are cleared, so the displayed subagent
                    ' name refreshed below comes out empty.
                    ra.subagentes = Nothing
                    'Recargamos el combo
                    cbSubAgente.ItemsSource = bd.subagentes.Where(Function(x) x.idAgente = ra.idAgente AndAlso (x.FechaBaja.HasValue = False OrElse (ra.idSubAgente.HasValue AndAlso x.idSubagente = ra.idSubAgente.Value))).ToList
                    ra.RefrescaNombreSubAgente()

                Case "fechaefecto"
                    'Establecemos la fecha de vencimiento
                    Select Case bd.enumeraciones.First(Function(x) x.idEnumeracion = ra.idDuracion).Codigo
                        Case "DUR.A"
                            'Anual
                            ra.FechaVencimiento = ra.FechaEfecto.AddYears(1)
                        Case "DUR.D"
                            'Decenal
                            ra.FechaVencimiento = ra.FechaEfecto.AddYears(10)
                        Case "DUR.U"
                            'Única
                            ra.FechaVencimiento = ra.FechaEfecto

                    End Select

                Case "fechabaja"
                    ' Clearing the removal date also clears its cause, so a cause is never kept
                    ' without a date.
                    If ra.FechaBaja Is Nothing Then
                        ra.idCausaBaja = Nothing
                    End If
            End Select
        End If
    End Sub

    ''' <summary>
    ''' Stops the user from picking the supplement removal cause by hand. If the record already
    ''' holds that cause, any change is let through, and clearing the value (Nothing) is always
    ''' allowed.
    ''' </summary>
    Private Sub cbCausaBaja_EditValueChanging(sender As Object, e As DevExpress.Xpf.Editors.EditValueChangingEventArgs) Handles cbCausaBaja.EditValueChanging
        Const cuCausaBajaSuplemento = "CABA.SUPL"
        Dim idCausaBajaSuplemento = bd.enumeraciones.First(Function(x) x.Codigo = cuCausaBajaSuplemento).idEnumeracion
        If (ra.idCausaBaja Is Nothing OrElse ra.idCausaBaja <> idCausaBajaSuplemento) AndAlso e.NewValue IsNot Nothing Then
            If CInt(e.NewValue) = idCausaBajaSuplemento Then
                'Esta causa de baja no es válida
                Global.DevExpress.Xpf.Core.DXMessageBox.Show("No se puede establecer la causa de baja por suplemento.")
                ' Cancelling the change keeps the editor's previous value.
                e.IsCancel = True
                e.Handled = True
            End If
        End If
    End Sub

#End Region

#Region " aux "
    ''' <summary>
    ''' Any code other than "CL" or "CE", including Nothing, falls through to the other-countries
    ''' document type. The enumeration value is returned as an Integer.
    ''' </summary>
    Private Shared Function ObtieneTipoDocumento(typeCode As String) As Integer
        Select Case typeCode
            Case "CL"
                Return CLaboralRegulado.TiposDocumentoCedulaCliente.Del_CiudanoEspaniol
            Case "CE"
                Return CLaboralRegulado.TiposDocumentoCedulaCliente.Del_CiudanoExtranjero
            Case Else
                Return CLaboralRegulado.TiposDocumentoCedulaCliente.De_otrosPaises
        End Select
    End Function
#End Region

#Region " validaciones "

    ''' <summary>
    ''' Empty or null cells are valid; only non-empty text goes through the Spanish phone check. The
    ''' next two handlers follow the same rule.
    ''' </summary>
    Private Sub gcTel1_Validate(sender As Object, e As GridCellValidationEventArgs) Handles gcTel1.Validate
        If e.Value IsNot Nothing AndAlso e.Value.ToString <> "" AndAlso Not e.Value.ToString.EsNumeroTelefonoEspañolValido Then
            e.IsValid = False
            e.SetError("Nº de teléfono 1 inválido")
        Else
            e.IsValid = True
        End If
    End Sub

    Private Sub gcTel2_Validate(sender As Object, e As GridCellValidationEventArgs) Handles gcTel2.Validate
        If e.Value IsNot Nothing AndAlso e.Value.ToString <> "" AndAlso Not e.Value.ToString.EsNumeroTelefonoEspañolValido Then
            e.IsValid = False
            e.SetError("Nº de teléfono 2 inválido")
        Else
            e.IsValid = True
        End If
    End Sub

    Private Sub gcEmail_Validate(sender As Object, e As GridCellValidationEventArgs) Handles gcEmail.Validate
        If e.Value IsNot Nothing AndAlso e.Value.ToString <> "" AndAlso Not e.Value.ToString.EsEmailValido Then
            e.IsValid = False
            e.SetError("email inválido")
        Else
            e.IsValid = True
        End If
    End Sub

#End Region

#Region " Tab gestiones "

    ''' <summary>
    ''' Only management rows whose type is `TGP.OTRAS` can be edited. When `GetRow` gives no
    ''' `gestionespolizassg`, the editor is not cancelled.
    ''' </summary>
    Private Sub tvGestiones_ShowingEditor(sender As Object, e As ShowingEditorEventArgs) Handles tvGestiones.ShowingEditor

        Const cuTipoGestionOtras = "TGP.OTRAS"
        Dim idTipoGestionOtras = bd.enumeraciones.First(Function(x) x.Codigo = cuTipoGestionOtras).idEnumeracion

        Dim g = TryCast(gcGestiones.GetRow(e.RowHandle), gestionespolizassg)
        If g IsNot Nothing AndAlso g.idTipo <> idTipoGestionOtras Then
            e.Cancel = True
            e.Handled = True
        End If
    End Sub

#End Region

#Region " Tab datos de poliza "


    Private Sub btQuitarSubAgente_Click(sender As Object, e As Windows.RoutedEventArgs)
        ' The save button's enabled state is used as the edit-mode flag; when it is disabled, the
        ' click does nothing.
        If ContenedorAplicacion.btGuardar.IsEnabled Then
            ra.idSubAgente = Nothing
            ra.subagentes = Nothing
            ra.RefrescaNombreSubAgente()

        End If
    End Sub

    Private Sub btBuscarAgente_Click(sender As Object, e As Windows.RoutedEventArgs)
        ' The search dialog opens only when the agent combo is enabled and editable.
        If cbAgente.IsEnabled = True And cbAgente.IsReadOnly = False Then
            Dim dx As New dxwAgentes(bd)
            If dx.ShowDialog Then
                ' The agent entity is looked up by the id chosen in the dialog; `First` throws if
                ' that id is not in `bd.agentes`.
                ra.agentes = bd.agentes.First(Function(x) x.idAgente = dx.idAgente)
                ra.idAgente_Nulable = dx.idAgente
                ra.idSubAgente = Nothing
                ra.subagentes = Nothing
                ra.RefrescaNombreSubAgente()
                ' Forces validation so the combo's error state reflects the agent set in code.
                Me.FuerzaValidarControl(cbAgente)

            End If
        End If
    End Sub

    Private Sub cbAgente_PreviewKeyDown(sender As Object, e As Windows.Input.KeyEventArgs) Handles cbAgente.PreviewKeyDown
        If e.Key = Input.Key.F6 Then
            ' F6 reuses the click handler; it does not read its Nothing arguments.
            btBuscarAgente_Click(Nothing, Nothing)
        End If
    End Sub


    Private Sub cbSubagente_PreviewKeyDown(sender As Object, e As Windows.Input.KeyEventArgs) Handles cbSubAgente.PreviewKeyDown
        If e.Key = Input.Key.F6 Then
            ' F6 runs the subagent search handler.
            btBuscarSubAgente_Click(Nothing, Nothing)
        End If
    End Sub

#End Region

#Region " postal code "

    Private Sub ucPolizaSG_ImprimirPlantilla(sender As Object, e As DevExpress.Xpf.Bars.ItemClickEventArgs, idPlantilla As Integer) Handles Me.ImprimirPlantilla
        Try
            ' Only template 0 is handled; any other id does nothing.
            Select Case idPlantilla
                Case 0
                    'Impresos genéricos
                    Dim idPlantillaImpresosGenericos = bd.plantillas.First(Function(x) x.Codigo = "IMPREPOLGEN").idPlantilla
                    Dim puedeImprimir As Boolean = True
                    ' With unsaved changes pending, the policy is saved before printing. Printing
                    ' goes ahead only when `Guardar` returns False.
                    If ContenedorAplicacion.btGuardar.IsEnabled Then
                        puedeImprimir = Not Guardar(Nothing, Nothing, False, True, 0)
                    End If

                    If puedeImprimir Then
                        Dim coPo = New List(Of polizassg)
                        coPo.Add(ra)
                        ' The current policy is passed as a one-item list.
                        Informes.MuestraImpresos(bd, idPlantillaImpresosGenericos, coPo, Me.GrupoDocumentos, Comun.dm.DockController)
                        ' Closes the splash screen if one is still showing after the forms are
                        ' displayed.
                        If DXSplashScreen.IsActive Then
                            DXSplashScreen.Close()
                        End If

                    End If

                Case Else
                    Exit Select

            End Select

        Catch ex As Exception
            ' Errors are logged and shown to the user instead of propagating.
            ErrorNoControladoAp(Me, ex)
            DXMessageBox.Show(ex.Message, "Error")
        End Try
    End Sub

    Private Sub beCodigoPostalTomador_PreviewKeyDown(sender As Object, e As Windows.Input.KeyEventArgs) Handles beCodigoPostalTomador.PreviewKeyDown
        If e.Key = Input.Key.F6 Then
            BeCodigoPostalTomador_DefaultButtonClick(Nothing, Nothing)
        End If
    End Sub

#End Region

#Region " Alertas "


    Private Sub TbAlerta_Loaded(sender As Object, e As RoutedEventArgs)
        Try
            ' The text block is cached only on its first load, so later Loaded events do not
            ' restart the animation.
            If tbAlerta Is Nothing Then
                tbAlerta = CType(sender, TextBlock)
                EstableceAlerta()

            End If
        Catch ex As Exception
            ErrorNoControladoAp(Me, ex)
            DXMessageBox.Show(ex.Message, "Error")
        End Try
    End Sub

    Private Sub EstableceAlerta()
        Try
            If tbAlerta IsNot Nothing Then
                ' An empty `AvisosEntidades` hides the text. `Hidden`, unlike `Collapsed`, keeps
                ' its layout space.
                If ra.AvisosEntidades <> "" Then

                    tbAlerta.Visibility = Windows.Visibility.Visible
                    Dim av = ra.AvisosEntidades
                    tbAlerta.Text = "Atención: " & ra.AvisosEntidades
                    ' `FindResource` throws if `sbBlink` is missing; the catch below reports it.
                    ' The storyboard is retargeted at the cached text block before it starts.
                    Dim sb As Animation.Storyboard = FindResource("sbBlink")
                    Animation.Storyboard.SetTarget(sb, tbAlerta)
                    BeginStoryboard(sb)
                Else
                    'Ocultamos el texto
                    tbAlerta.Visibility = Windows.Visibility.Hidden
                End If

            End If
        Catch ex As Exception
            ErrorNoControladoAp(Me, ex)
            DXMessageBox.Show(ex.Message, "Error")
        End Try
    End Sub

    Private Sub gcAsegurados_DespuesEliminar(gc As tsGridControl) Handles gcAsegurados.DespuesEliminar
        ' Deleting insured persons may change `AvisosEntidades`, so the warning is recomputed.
        EstableceAlerta()
    End Sub


#End Region


End Class
