' Runs around saving an accident claim (siniestros) held in DataContext and when the control's
' state changes. The AntesGuardar handler stamps the creator, modifier and modification time,
' checks the workshop fields, warns about missing receipts and sets FechaProximoRecordatorio; any
' error it collects sets Cancelar and hands the messages back through MensajesError. The
' DespuesGuardar handler turns the typed opposing-party and workshop data into linked entidades
' and direcciones rows and then calls bd.GuardarCambios itself. The EstadoCambiado handler sets
' how the documents and gestiones grids can be edited on an open claim.
Imports bdGestionSeltefen
Imports tsWPF
Imports tsl5.Extensiones
Imports DevExpress.Xpf.Core

Partial Public Class ucSiniestro
    Inherits tsWPF.tsUserControl

    Private Sub ucSiniestro_AntesGuardar(sender As Object, e As DevExpress.Xpf.Bars.ItemClickEventArgs, ByRef Cancelar As Boolean, ByRef MensajesError As Hashtable, OpcionGuardado As Integer) Handles Me.AntesGuardar

        Dim hError As New Hashtable
        Try

            Dim siniestro = DirectCast(DataContext, siniestros)
            If Estado = tsWPF.Comun.EstadosAplicacion.Insertando Then siniestro.idUsuarioCreador = Utilidades.dsc.idUsuario

            siniestro.idUsuarioModificador = Utilidades.dsc.idUsuario
            siniestro.FechaModificacion = Utilidades.AhoraMysql(bd)

            ' Xor raises the error only when exactly one of the two is filled. Postal code "28001"
            ' with an empty address fails, while both empty or both filled pass.
            If (siniestro.CodigoPostalTallerTmp.NothingAVacio = "") Xor (siniestro.DomicilioTallerTmp.NothingAVacio = "") Then
                hError.Add("ALMACENAR-DIRECCION_TALLER_OBLIGATORIO", "El código postal y dirección del taller son obligatorios en el caso de tener dirección.")
            End If

            ' An address alone does not trigger this check, but the Xor check above has already
            ' required a postal code whenever an address is given. VB compares Nothing as equal to
            ' "", so null fields count as empty here.
            If (siniestro.CodigoPostalTallerTmp <> "" Or siniestro.CifTallerTmp <> "") And siniestro.RazonSocialTallerTmp = "" Then
                hError.Add("ALMACENAR-RAZONSOCIAL_TALLER_OBLIGATORIO", "La razón social del taller es obligatoria en el caso de tener dirección o dni/cif.")
            End If

            ' The receipt warning and the reminder date are only worked out when validation found
            ' no error.
            If hError.Count = 0 Then

                'COMPROBAMOS QUE EXISTEN RECIBOS PARA ESE SINIESTRO
                Dim poliza = siniestro.polizassg
                ' Ids of the cancellation causes that disqualify a receipt, looked up by code in
                ' bd.
                Dim idsEstadosBaja = (From x In bd.enumeraciones Where (x.Codigo = "CABA.SUST" Or x.Codigo = "CABA.DES" Or x.Codigo = "CABA.DUP" Or x.Codigo = "CABA.ER" Or x.Codigo = "CABA.PGO" Or x.Codigo = "CABA.05N" Or x.Codigo = "CABA.PGD") Select x.idEnumeracion).ToList

                ' Checks the receipts bound to the grid rather than querying bd. A cast failure or
                ' a null source throws, and the Catch turns that into ALMACENAR-DESCONOCIDO, which
                ' cancels the save.
                Dim rec = CType(gcRecibos.ItemsSource, List(Of recibos))
                ' A receipt covers the accident when it starts on or before that date and ends on
                ' or after it, or has no end date, and was not cancelled for one of the causes
                ' above. This only warns and never cancels, and closed claims skip it.
                If Not rec.Any(Function(x) x.FechaInicio <= siniestro.FechaAccidente And (siniestro.FechaAccidente <= x.FechaFin Or x.FechaFin Is Nothing) And (x.idCausaBaja Is Nothing OrElse Not idsEstadosBaja.Contains(x.idCausaBaja.Value))) And Not siniestro.FechaCierre.HasValue Then
                    DXMessageBox.Show("Atención. No existen recibos vigentes para la fecha del accidente.", "Atención")
                End If

                Dim ahora = Utilidades.AhoraMysql(bd)
                ' Commits a reminder date still being edited in the gestiones grid, so the scan
                ' below sees it.
                gcGestiones.View.CommitEditing()
                ' Comparing against ahora.Date keeps reminders dated today. When none qualify,
                ' FechaProximoRecordatorio keeps its previous value.
                If siniestro.gestionessiniestros.Any(Function(x) x.FechaRecordatorio IsNot Nothing AndAlso x.FechaRecordatorio.Value >= ahora.Date) Then
                    ' Takes the nearest reminder from today on, as DespuesGuardar counts them. With
                    ' reminders on the 3rd and 20th, the 3rd is stored.
                    siniestro.FechaProximoRecordatorio = siniestro.gestionessiniestros.Where(Function(x) x.FechaRecordatorio IsNot Nothing AndAlso x.FechaRecordatorio.Value >= ahora.Date).OrderBy(Function(x) x.FechaRecordatorio).First.FechaRecordatorio
                End If
            End If

        Catch ex As Exception
            ' Any exception becomes a single error entry, so the save is cancelled rather than the
            ' exception escaping.
            hError.Add("ALMACENAR-DESCONOCIDO", ex.Message)
        End Try

        ' Cancelar and MensajesError are only touched when there is at least one error.
        If hError.Count > 0 Then
            Cancelar = True
            MensajesError = hError
        End If

    End Sub

    Private Sub ucSiniestro_DespuesGuardar(sender As Object, e As DevExpress.Xpf.Bars.ItemClickEventArgs, OpcionGuardado As Integer) Handles Me.DespuesGuardar

        Try
            Dim siniestro = DirectCast(DataContext, siniestros)

            ' Keeps the saved claim's id in the control's field.
            _idSiniestro = siniestro.idSiniestro

            Dim nuevo As entidades = Nothing
            ' A new opposing-party entity is built only when none is linked and a name was typed.
            ' A null name compares equal to "" and skips this.
            If siniestro.entidades Is Nothing AndAlso siniestro.RazonSocialContrarioTmp <> "" Then
                nuevo = New entidades
                siniestro.entidades = nuevo
                ' The CIF is stored trimmed, and only when it is not blank.
                If siniestro.CifContrarioTmp.NothingAVacio.Trim <> "" Then nuevo.CIF = siniestro.CifContrarioTmp.Trim
                nuevo.RazonSocial = siniestro.RazonSocialContrarioTmp
                nuevo.Telefono1 = siniestro.TelefonoContrario1Tmp
                nuevo.Telefono2 = siniestro.TelefonoContrario2Tmp
                nuevo.Email = siniestro.EmailContrarioTmp
                ' Registering the entity with bd lets GuardarCambios further down insert it
                ' together with the claim link.
                bd.entidades.AddObject(nuevo)
            Else
                If siniestro.idEntidadContrario IsNot Nothing Then
                    ' First throws when the id matches no entity. The Catch shows that error, and
                    ' GuardarCambios is never reached.
                    nuevo = (From x In bd.entidades Where x.idEntidad = siniestro.idEntidadContrario).First
                End If
            End If

            If nuevo IsNot Nothing Then
                siniestro.entidades.EsContrarioSiniestro = True
                ' An address is only added when the entity has none and a street was typed. An
                ' empty municipality code is stored as Nothing, not "".
                If siniestro.entidades.direcciones1 Is Nothing AndAlso siniestro.DomicilioContrarioTmp.ObjetoNothingAVacio <> "" Then
                    Dim nuevaDireccion = New direcciones
                    nuevo.direcciones1 = nuevaDireccion
                    With nuevaDireccion
                        .Direccion = siniestro.DomicilioContrarioTmp.ObjetoNothingAVacio
                        .CodigoMunicipio = If(siniestro.CodigoPoblacionContrarioTmp.ObjetoNothingAVacio = "", Nothing, siniestro.CodigoPoblacionContrarioTmp)
                        .CodigoPostal = siniestro.CodigoPostalContrarioTmp.ObjetoNothingAVacio
                        ' First throws if no enumeration has this code.
                        .idTipo = (From x In bd.enumeraciones Where x.Codigo = "TIPDIR.CORREO").First.idEnumeracion
                    End With
                    bd.direcciones.AddObject(nuevaDireccion)
                End If
            End If

            Dim nuevo2 As entidades = Nothing
            ' Mirrors the opposing-party logic for the workshop through entidades1, but carries
            ' only one phone number.
            If siniestro.entidades1 Is Nothing AndAlso siniestro.RazonSocialTallerTmp <> "" Then
                nuevo2 = New entidades
                siniestro.entidades1 = nuevo2
                If siniestro.CifTallerTmp.NothingAVacio.Trim <> "" Then nuevo2.CIF = siniestro.CifTallerTmp.Trim
                nuevo2.RazonSocial = siniestro.RazonSocialTallerTmp
                nuevo2.Telefono1 = siniestro.TelefonoTallerTmp
                nuevo2.Email = siniestro.EmailTallerTmp
                bd.entidades.AddObject(nuevo2)
            Else
                If siniestro.idEntidadTaller IsNot Nothing Then
                    nuevo2 = (From x In bd.entidades Where x.idEntidad = siniestro.idEntidadTaller).First
                End If
            End If

            If nuevo2 IsNot Nothing Then
                siniestro.entidades1.EsTaller = True
                If siniestro.entidades1.direcciones1 Is Nothing AndAlso siniestro.DomicilioTallerTmp.ObjetoNothingAVacio <> "" Then
                    Dim nuevaDireccion = New direcciones
                    nuevo2.direcciones1 = nuevaDireccion
                    With nuevaDireccion
                        .Direccion = siniestro.DomicilioTallerTmp.ObjetoNothingAVacio
                        .CodigoMunicipio = If(siniestro.CodigoPoblacionTallerTmp.ObjetoNothingAVacio = "", Nothing, siniestro.CodigoPoblacionTallerTmp)
                        .CodigoPostal = siniestro.CodigoPostalTallerTmp.ObjetoNothingAVacio
                        .idTipo = (From x In bd.enumeraciones Where x.Codigo = "TIPDIR.CORREO").First.idEnumeracion
                    End With
                    bd.direcciones.AddObject(nuevaDireccion)
                End If
            End If

            ' One save persists the new entities, their addresses and the EsContrarioSiniestro and
            ' EsTaller flags together.
            bd.GuardarCambios()

            Dim hoy = Utilidades.AhoraMysql(bd).Date
            ' Rows without a reminder date drop out of the filter; only the count of the list is
            ' used.
            Dim sinRec = (From x In siniestro.gestionessiniestros Where x.FechaRecordatorio >= hoy Order By x.FechaRecordatorio).ToList

            ' The warning needs a non-null sender and an open claim. Callers passing Nothing get
            ' no message.
            If sender IsNot Nothing And sinRec.Count = 0 And Not siniestro.FechaCierre.HasValue Then
                DXMessageBox.Show("No existe ningún recordatorio posterior a hoy.", "Atención")
            End If
        Catch ex As Exception
            ' Errors are only displayed, not rethrown, so the caller is not told that this step
            ' failed.
            DXMessageBox.Show(ex.Message, "Error")
        End Try
    End Sub

    Private Sub ucSiniestro_EstadoCambiado(EstadoAnterior As tsWPF.Comun.EstadosAplicacion, EstadoNuevo As tsWPF.Comun.EstadosAplicacion) Handles Me.EstadoCambiado
        ' The flag is True when the user lacks modify permission.
        Dim soloLectura As Boolean = Not PermisosConcedidos.Modificar
        Select Case EstadoNuevo
            Case tsWPF.Comun.EstadosAplicacion.SoloLectura

                Dim siniestro = DirectCast(DataContext, siniestros)
                Dim poliza = siniestro.polizassg

                ' Only open claims get these grid settings; closed claims, and every state other
                ' than SoloLectura, leave the grids as they are.
                If Not siniestro.FechaCierre.HasValue Then

                    If soloLectura Then
                        EstableceSoloLectura(False)
                        ' Without permission, the documents grid stays editable but its
                        ' description column is read-only, and neither grid offers a new-item row.
                        tvDocumentos.AllowEditing = True
                        gcDescripcionDocumento.ReadOnly = True
                        tvGestiones.NewItemRowPosition = DevExpress.Xpf.Grid.NewItemRowPosition.None
                        tvDocumentos.NewItemRowPosition = DevExpress.Xpf.Grid.NewItemRowPosition.None
                    Else
                        gcDescripcionDocumento.ReadOnly = False
                        tvGestiones.NewItemRowPosition = DevExpress.Xpf.Grid.NewItemRowPosition.Bottom
                        tvDocumentos.NewItemRowPosition = DevExpress.Xpf.Grid.NewItemRowPosition.Bottom
                    End If

                End If
        End Select
        ' Runs for every state change, whichever branch was taken above.
        EstableceAlerta()
    End Sub

End Class
