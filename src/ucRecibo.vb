' Code-behind for a receipt editing screen. ObtieneBD creates the data context, and the permission
' and state-change handlers then decide what the user may edit, using that context, the loaded
' record ra and the database id. Field validation checks receipt-number uniqueness and IBAN
' format. The grid and link handlers open related screens, and VerDocumento writes a stored file
' to disk and opens it.
Imports System.Windows
Imports tsWPF
Imports bdGestionSeltefen
Imports DevExpress.Data.Filtering
Imports DevExpress.Xpf.Core

Partial Public Class ucRecibo
    Inherits tsWPF.tsUserControl

    Public Overrides Function ObtieneBD() As Object

        ' The context is kept in bd as well as returned, because every other handler here queries
        ' through bd.
        bd = gestionseltefenEntities.NuevoContexto(True, False, True, , True, Me)

        Return bd

    End Function

    Public Overrides Function ObtienePermisos() As tsWPF.Permisos

        Dim Permisos As tsWPF.Permisos
        Permisos = Utilidades.ObtienePermisos(bd, "AP.SEG-GENERALES", Utilidades.dsc.idUsuario)

        ' Uses non-short-circuit Or, so all three id comparisons always run. A log id, or a
        ' database id other than these three names (for example "pruebas"), removes the create and
        ' modify rights granted under AP.SEG-GENERALES. The same test is repeated in
        ' ap_EstadoCambiado, so the two must be changed together.
        If _idlog.HasValue Or Not (gestionseltefenEntities.bdga.id.ToLower = "sabado" Or gestionseltefenEntities.bdga.id.ToLower = "desarrollo" Or gestionseltefenEntities.bdga.id.ToLower = "producción") Then
            Permisos.Nuevos = False
            Permisos.Modificar = False
        End If

        Return Permisos

    End Function

    Private Sub ucRecibo_ValidarControl(sender As Object, e As DevExpress.Xpf.Editors.ValidationEventArgs, ByRef ev As ErrorValidacion, ByRef ValorOriginalCambiado As Object) Handles Me.ValidarControl

        Dim ps As PropiedadesTS
        ' Late-bound member access, resolved at run time. The sender's parent is expected to
        ' expose propiedadests.
        ps = sender.parent.propiedadests

        Try
            If ps IsNot Nothing Then

                ' Clears any earlier error under the same "validando-" key before revalidating, so
                ' a value that is now correct drops its old message. The Catch block below builds
                ' this same key.
                Me.ErroresValidacion.EliminaError("validando-" + ps.NombreCampo)

                Select Case ps.NombreCampo.ToLower

                    Case "numerorecibo"

                        If e.Value IsNot Nothing AndAlso e.Value.ToString <> "" Then
                            ' Another receipt with this number blocks the value only when its
                            ' policy belongs to the same company as ra's policy; ra itself is
                            ' excluded by idRecibo. Empty or null values skip the check.
                            If (From x In bd.recibos Where x.NumeroRecibo = e.Value.ToString And x.polizassg.idCompania = ra.polizassg.idCompania And x.idRecibo <> ra.idRecibo).Any Then
                                Throw New Exception("Ya Existe un recibo con ese nº")
                            End If
                        End If

                    Case "iban"
                        If e.Value IsNot Nothing AndAlso e.Value.ToString <> "" Then
                            If Not tsl5.Bancos.Genericas.IBANCorrecto(e.Value.ToString) Then
                                Throw New Exception("IBAN Incorrecto")
                            End If
                        End If

                End Select

            End If

        Catch ex As Exception

            ' Errors are thrown inside the Select only to reach this block, which turns the
            ' exception message into a Critical ErrorValidacion returned through the ByRef ev and
            ' marks the editor invalid.
            Dim mensaje As String = "validando-"
            If ps IsNot Nothing Then mensaje += ps.NombreCampo

            ev = New ErrorValidacion(mensaje, sender, ex.Message, ex, DevExpress.XtraEditors.DXErrorProvider.ErrorType.Critical)
            e.IsValid = False

        End Try

    End Sub

    Private Sub hlPropuesta_Click(sender As Object, e As RoutedEventArgs) Handles hlPropuesta.Click

        ' Opens the policy screen for the receipt's policy, with the same behaviour as
        ' AbrirEscritorioPoliza below.
        FuncionesDinamicas.AbrirAp(New ucPolizaSG(ra.idPoliza, Nothing, Nothing), "")

    End Sub

    Private Sub AbrirEscritorioPoliza(sender As Object, e As RoutedEventArgs)
        FuncionesDinamicas.AbrirAp(New ucPolizaSG(ra.idPoliza, Nothing, Nothing), "")
    End Sub

    Private Sub tbValidarSoloNumerosRetornos(sender As Object, e As DevExpress.Xpf.Editors.ValidationEventArgs)
        ' CR and LF are allowed as well as digits, so multi-line numeric text passes. An empty
        ' string passes because All is True on an empty sequence, and a null value is not checked.
        If e.Value IsNot Nothing AndAlso Not e.Value.ToString.All(Function(c) Char.IsDigit(c) OrElse c = ControlChars.Cr OrElse c = ControlChars.Lf) Then
            e.IsValid = False
            e.ErrorContent = "Sólo se admiten números"
        End If
    End Sub


    Private Sub tvGestiones_ValidateRow(sender As Object, e As DevExpress.Xpf.Grid.GridRowValidationEventArgs) Handles tvGestiones.ValidateRow

        Dim gestion As gestionesrecibos
        ' Reads the grid's current item rather than the row in the event args. Only an empty
        ' idUsuario is filled with the current user, so an existing author is never overwritten.
        gestion = gcGestiones.CurrentItem

        If Not gestion.idUsuario.HasValue Then
            gestion.idUsuario = Utilidades.dsc.idUsuario
        End If

    End Sub

    Private Sub btBuscarSubAgente_Click(sender As Object, e As RoutedEventArgs)

        ' A subagent is chosen only within the assigned agent. Without an agent, the dialog is not
        ' shown and the user is asked to set one first.
        If ra.idAgente_Nulable.HasValue Then

            Dim dlg As New dxwSubAgentes(bd, ra.idAgente.Value)
            ' ShowDialog returns a nullable Boolean, so a closed dialog without a result counts as
            ' False and leaves idSubagente unchanged.
            If dlg.ShowDialog Then
                ra.idSubagente = dlg.idSubAgente
                ra.RefrescaNombreSubAgente()
            End If

        Else
            DXMessageBox.Show("Antes debe asignar el agente", "Atención")
        End If

    End Sub

    Private Sub apCL_Enlazar(Celda As DevExpress.Xpf.Grid.EditGridCellData, Defecto As Boolean) Handles Me.Enlazar

        ' Dispatches on the lower-cased column name. Each case reads the current item of its own
        ' grid and opens the matching detail screen.
        Select Case Celda.Column.FieldName.ToLower
            Case "entidades.cif"
                Dim idEntidad As Integer = CType(gcAsegurados.CurrentItem, entidadespolizas).idEntidad
                Dim ap As New ucEntidad(idEntidad)
                FuncionesDinamicas.AbrirAp(ap, "")

            Case "idlog"

                Dim log As logs = gcLogs.CurrentItem
                Dim ap As New ucRecibo(Nothing, log.idLog, Nothing)
                FuncionesDinamicas.AbrirAp(ap, "")

            Case "idliquidacionagente"
                ' The id is nullable here, and the screen opens only when the regularization is
                ' linked to an agent liquidation.
                Dim idLiquidacionAgente As Integer? = CType(gcRegularizacionesAgente.CurrentItem, regularizacionespagosagentes).idLiquidacionAgente

                If idLiquidacionAgente.HasValue Then
                    Dim ap As New ucLiquidacionAgentes(idLiquidacionAgente.Value)
                    FuncionesDinamicas.AbrirAp(ap, "")
                End If

            Case "liquidacionesagentes.idliquidacionagente"

                Dim idLiquidacionesAgente As Integer = CType(gcLiquidacionesAgente.CurrentItem, liquidacionesagenterecibos).idLiquidacionesAgente
                Dim ap As New ucLiquidacionAgentes(idLiquidacionesAgente)
                FuncionesDinamicas.AbrirAp(ap, "")

            Case "liquidacionescompanias.idliquidacioncia"

                Dim idLiquidacionCia As Integer = CType(gcLiquidacionesCia.CurrentItem, liquidacionescompaniasrecibos).idLiquidacionCia
                Dim ap As New ucLiquidacionCompannias(idLiquidacionCia)
                FuncionesDinamicas.AbrirAp(ap, "")

        End Select

    End Sub

    Private Sub ap_EstadoCambiado(EstadoAnterior As Comun.EstadosAplicacion, EstadoNuevo As Comun.EstadosAplicacion) Handles Me.EstadoCambiado

        Select Case EstadoNuevo

            Case Comun.EstadosAplicacion.Nuevo
                ' FechaBajaAnt keeps the cancellation date as loaded. It is cleared for a new
                ' record and refreshed from ra each time the screen returns to query mode.
                FechaBajaAnt = Nothing

            Case Comun.EstadosAplicacion.Consulta

                FechaBajaAnt = ra.FechaBaja

                If _idlog.HasValue Or Not (gestionseltefenEntities.bdga.id.ToLower = "sabado" Or gestionseltefenEntities.bdga.id.ToLower = "desarrollo" Or gestionseltefenEntities.bdga.id.ToLower = "producción") Then
                    Me.EstableceSoloLectura(False)
                Else

                    Dim camposSL = New List(Of tsWPF.tsLayoutItem)

                    ' Super users get the whole field list passed with False, while the normal
                    ' branch below passes only the fields that apply, with True.
                    If Me.ModoSuperUsuario Then

                        camposSL.Add(liAgente)
                        camposSL.Add(liPrimaNeta)
                        camposSL.Add(liTotalComision)
                        camposSL.Add(liRecargoExterno)
                        camposSL.Add(liSobrecomision)
                        camposSL.Add(liBonusMalus)
                        camposSL.Add(liConsorcio)
                        camposSL.Add(liImpuesto)
                        camposSL.Add(liTipo)
                        camposSL.Add(liTipoPago)
                        camposSL.Add(liFechaEfecto)
                        camposSL.Add(liFechaBaja)
                        camposSL.Add(liBloqueoFacturacion)
                        camposSL.Add(liFechaPago)
                        camposSL.Add(liFechaDevolucionBanco)
                        camposSL.Add(liNumeroRecibo)

                        Me.EstableceSoloLectura(camposSL, False)

                    Else

                        Dim Permisos As tsWPF.Permisos
                        Permisos = Utilidades.ObtienePermisos(bd, "AP.CONTABILIDAD", Utilidades.dsc.idUsuario)

                        ' Amounts and effect date are locked only once the receipt has a billing
                        ' date. The agent and billing-block fields stay editable for users holding
                        ' modify rights on AP.CONTABILIDAD.
                        If ra.FechaFacturacion.HasValue Then

                            If Not Permisos.Modificar Then camposSL.Add(liAgente)
                            camposSL.Add(liPrimaNeta)
                            camposSL.Add(liTotalComision)
                            camposSL.Add(liRecargoExterno)
                            camposSL.Add(liSobrecomision)
                            camposSL.Add(liBonusMalus)
                            camposSL.Add(liConsorcio)
                            camposSL.Add(liImpuesto)
                            camposSL.Add(liTipo)
                            If ra.idRemesa IsNot Nothing Or
                                ra.FechaBaja IsNot Nothing Or
                                ra.FechaDevolucionBanco IsNot Nothing Or
                                ra.FechaPago IsNot Nothing Then camposSL.Add(liTipoPago)

                            camposSL.Add(liFechaEfecto)
                            ' Age is measured against the time returned by AhoraMysql. A receipt
                            ' billed 100 days ago gives 100 > 90, which locks the cancellation
                            ' date; one billed exactly 90 days ago does not lock it.
                            If Utilidades.AhoraMysql(bd).Subtract(ra.FechaFacturacion.Value).TotalDays > 90 Then camposSL.Add(liFechaBaja)

                            If Not Permisos.Modificar Then camposSL.Add(liBloqueoFacturacion)

                        End If

                        Dim tpe, tpb, tpc, tpf, tpcs As Integer
                        ' First throws when a code is missing from enumeraciones, and the
                        ' Catch-free handler lets that exception propagate.
                        tpe = (From x In bd.enumeraciones Where x.Codigo = "TIPP.PE").First.idEnumeracion
                        tpb = (From x In bd.enumeraciones Where x.Codigo = "TIPP.BA").First.idEnumeracion
                        tpc = (From x In bd.enumeraciones Where x.Codigo = "TIPP.CIA").First.idEnumeracion
                        tpf = (From x In bd.enumeraciones Where x.Codigo = "TIPP.FAE").First.idEnumeracion

                        If ra.FechaPago IsNot Nothing Then
                            If Not Permisos.Modificar Then camposSL.Add(liFechaPago)
                        End If

                        ' Without modify rights, the payment date is locked for TIPP.BA payments,
                        ' when company liquidations exist, or when enumeraciones2.ValorNumerico1
                        ' is 0 and the payment type is none of PE, FAE or CIA.
                        If Not Permisos.Modificar AndAlso
                            ((Not camposSL.Contains(liFechaPago) AndAlso ra.idTipoPago = tpb) OrElse
                            ra.liquidacionescompaniasrecibos.Any OrElse
                            (ra.enumeraciones2 IsNot Nothing AndAlso
                                ra.enumeraciones2.ValorNumerico1 = 0 AndAlso
                                ra.idTipoPago <> tpe AndAlso
                                ra.idTipoPago <> tpf AndAlso
                                ra.idTipoPago <> tpc)) Then
                            camposSL.Add(liFechaPago)
                        End If

                        tpcs = (From x In bd.enumeraciones Where x.Codigo = "CABA.SUST").First.idEnumeracion

                        ' A cancellation date is also locked once any company liquidation of type
                        ' TIPLIQ.DEVUELTO covers the receipt.
                        If Not camposSL.Contains(liFechaBaja) AndAlso
                            ra.FechaBaja IsNot Nothing AndAlso
                            ra.liquidacionescompaniasrecibos.Any(Function(x) x.liquidacionescompanias.enumeraciones.Codigo = "TIPLIQ.DEVUELTO") Then
                            camposSL.Add(liFechaBaja)
                        End If

                        ' With an empty list, the call still happens when the cancellation cause
                        ' is CABA.SUST, passing the empty list with True.
                        If camposSL.Count > 0 Or ra.idCausaBaja = tpcs Then Me.EstableceSoloLectura(camposSL, True)

                    End If

                End If

        End Select

        ' Runs for every new state, including states not handled by the Select.
        EstableceAlerta()

    End Sub

    Private Sub VerDocumento(sender As Object, e As RoutedEventArgs)

        Try

            ' For this row handle the row is read before committing, whereas the other branch
            ' commits first so pending cell edits are included in the row it reads.
            If gcGestiones.View.FocusedRowHandle = -2147483647 Then
                doc = gcGestiones.GetRow(-2147483647)
                gcGestiones.View.CommitEditing(True, False)
            Else
                'F3090: Cuando el usuario desea descargar un PDF sin guardar el tema del cambio de cia o ramo antes de mostrar el PDF
                gcGestiones.View.CommitEditing(True, False)
                doc = gcGestiones.GetFocusedRow()
            End If

            ' Opens the file only when a row, its file record, a file name and the file bytes are
            ' all present; otherwise it does nothing.
            If Me.doc IsNot Nothing AndAlso Me.doc.ficheros IsNot Nothing AndAlso Me.doc.ficheros.NombreFichero IsNot Nothing AndAlso Me.doc.ficheros.Fichero IsNot Nothing Then


                Dim nombre As String

                ' Writes into a freshly obtained random directory, keeping the stored file name so
                ' that Process.Start can pick the associated program by extension.
                nombre = tsl5.Utilidades.ObtieneDirectorioAleatorio & "\" & doc.ficheros.NombreFichero

                tsl5.Utilidades.ByteArrayAFichero(Me.doc.ficheros.Fichero, nombre, True)
                Process.Start(nombre)

            End If

        Catch ex As Exception
            ' Any failure in committing the edit, writing the file or launching the program is
            ' reported to the user in a message box instead of being raised.
            DXMessageBox.Show(ex.Message, "Atención")
        End Try

    End Sub

End Class
