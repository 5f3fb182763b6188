' Supports the receipt editor control: it fills the lookup drop-downs and the shared action list,
' maps function keys to those actions, sets the document panel caption and tag from the edit
' state, and adds a context-menu command that resends a message. The key handler passes the same
' numeric action ids that EstableceDataContextSecundarios puts in the action list to
' uc_EjecutarAccionAsync. Cargado registers ReenviarMensaje on the message grid. ReenviarMensaje
' queues a copy of the selected message, saves through the base Guardar and then refreshes the
' control.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports DevExpress.Xpf.Core
Imports DevExpress.Xpf.Editors
Imports bdGestionSeltefen
Imports tsl5
Imports tsl5.Extensiones
Imports tsWPF
Imports tsWPF.Comun

Partial Public Class ucRecibo
    Inherits tsWPF.tsUserControl

    Public Overrides Sub EstableceDataContextSecundarios(Optional Background As Boolean = False)
        ' Only agents without a leaving date are listed, plus the agent already assigned to the
        ' current receipt, so an old receipt still shows its agent after that agent has left.
        cbAgente.ItemsSource = bd.agentes.Where(Function(x) x.FechaBaja Is Nothing OrElse x.idAgente = ra.idAgente) _
            .OrderBy(Function(x) x.Nombre).ToList

        'Montamos el desplegable de las causas de baja
        cbCausaBaja.ItemsSource = bd.enumeraciones.Where(Function(x) x.gruposenumeraciones.Grupo = "CABA").OrderBy(Function(X) X.Descripcion).ToList

        'Montamos el desplegable de las causas de devolución
        cbCausaDevolucion.ItemsSource = bd.enumeraciones.Where(Function(x) x.gruposenumeraciones.Grupo = "CAUD").OrderBy(Function(x) x.Descripcion).ToList

        'Montamos el desplegable de los tipos de recibo
        cbTipoRecibo.ItemsSource = bd.enumeraciones.Where(Function(x) x.gruposenumeraciones.Grupo = "TRC").OrderBy(Function(x) x.Descripcion).ToList

        'Montamos el desplegable de tipos de pago
        cbTipoPago.ItemsSource = (From X In bd.enumeraciones.Where(Function(x) x.gruposenumeraciones.Grupo = "TIPP").ToList
                                  Select New With {X.idEnumeracion, .CodigoDescripcion = X.Codigo.Split("."c)(1) & " - " & X.Descripcion}).OrderBy(Function(x) x.CodigoDescripcion).ToList

        'Montamos el desplegable de sexo
        cbSexo.ItemsSource = bd.enumeraciones.Where(Function(x) x.gruposenumeraciones.Grupo = "SEXO").OrderBy(Function(x) x.Descripcion).ToList
        ' Both driver sex combos reuse the same list instance that was built for cbSexo.
        cbSexoConductorHabitual.ItemsSource = cbSexo.ItemsSource
        cbSexoConductorOcasional.ItemsSource = cbSexo.ItemsSource
        ' The action list is built only while the container's action combo is empty, so later
        ' calls keep whatever list is already there.
        If Me.ContenedorAplicacion.cbAcciones.ItemsSource Is Nothing Then
            Dim Acciones As New List(Of tsWPF.Accion)
            Acciones.Add(New tsWPF.Accion With {.idAccion = 1, .Descripcion = "GENERA CARTA AVISO REMESA O COBRO DIRECTO (F9)"})
            Acciones.Add(New tsWPF.Accion With {.idAccion = 2, .Descripcion = "IMPRIME RECIBO COMPAÑÍA (F10)"})
            Acciones.Add(New tsWPF.Accion With {.idAccion = 3, .Descripcion = "SUSTITUYE EL RECIBO EN PANTALLA (F11)"})
            Acciones.Add(New tsWPF.Accion With {.idAccion = 5, .Descripcion = "IMPRESIÓN RECIBO GENÉRICO (F12)"})
            Acciones.Add(New tsWPF.Accion With {.idAccion = 7, .Descripcion = "IMPRESIÓN RECIBO GENÉRICO PARA CLIENTE"})
            ' Action 4 is added only when the current user has modify permission on
            ' "AP.SEG-GENERALES". Without it the list has six entries instead of seven.
            If Utilidades.ObtienePermisos(bd, "AP.SEG-GENERALES", Utilidades.dsc.idUsuario).Modificar Then
                Acciones.Add(New tsWPF.Accion With {.idAccion = 4, .Descripcion = "GENERA REGULARIZACION DEVOLUCIÓN IMPORTE AL AGENTE"})
            End If
            Acciones.Add(New tsWPF.Accion With {.idAccion = 6, .Descripcion = "MARCA RECIBO YA FACTURADO COMO COBRADO EN CIA"})
            Me.ContenedorAplicacion.cbAcciones.ItemsSource = Acciones
            ' Preselects the first entry, which is always action 1.
            Me.ContenedorAplicacion.beAcciones.EditValue = Acciones.First.idAccion
        End If

    End Sub

    ''' <summary>
    ''' Plain F9, F11 and F12 map to actions 1, 3 and 5. When WPF reports a key as Key.System, the
    ''' real key is in SystemKey, so F10, F11 and F12 are matched there.
    ''' </summary>
    Private Sub uc_TeclaFuncionPulsada(sender As Object, e As KeyEventArgs) Handles Me.TeclaFuncionPulsada
        Select Case e.Key
            Case Key.F9
                MyBase.ValidaControlObjetoActual()
                uc_EjecutarAccionAsync(Nothing, Nothing, 1)
            Case Key.F11
                MyBase.ValidaControlObjetoActual()
                uc_EjecutarAccionAsync(Nothing, Nothing, 3)
            Case Key.F12
                MyBase.ValidaControlObjetoActual()
                uc_EjecutarAccionAsync(Nothing, Nothing, 5)
            Case Key.System
                Select Case e.SystemKey
                    Case Key.F10
                        MyBase.ValidaControlObjetoActual()
                        uc_EjecutarAccionAsync(Nothing, Nothing, 2)
                        ' Marking the event handled stops the system-key default, such as menu
                        ' activation, from also running.
                        e.Handled = True
                    Case Key.F11
                        MyBase.ValidaControlObjetoActual()
                        uc_EjecutarAccionAsync(Nothing, Nothing, 3)
                        e.Handled = True
                    Case Key.F12
                        MyBase.ValidaControlObjetoActual()
                        uc_EjecutarAccionAsync(Nothing, Nothing, 5)
                        e.Handled = True
                End Select
            ' F10 reported directly as Key.F10 runs nothing. Action 2 is reached only through the
            ' Key.System branch.
            Case Key.F10
        End Select
    End Sub

    Public Overrides Sub EstableceTitulo()
        ' In edit mode the caption shows the receipt code, plus " R.C.:" and _idlog when it is
        ' set. The tag becomes "Recibo." plus the id, for example "Recibo.42". Any other state
        ' gets "Recibo.Nuevo".
        If Estado = EstadosAplicacion.Edicion Then
            If _idlog IsNot Nothing Then
                Dim ra As bdGestionSeltefen.recibos = CType(Me.DataContext, bdGestionSeltefen.recibos)
                docpanel.Caption = "Recibo. " + ra.CodigoRecibo + " R.C.:" + _idlog.ToString()
                docpanel.Tag = "Recibo." & ra.idRecibo

            Else
                Dim ra As bdGestionSeltefen.recibos = CType(Me.DataContext, bdGestionSeltefen.recibos)
                docpanel.Caption = "Recibo. " + ra.CodigoRecibo
                docpanel.Tag = "Recibo." & ra.idRecibo
            End If
        Else
            docpanel.Caption = "Recibo Nuevo"
            docpanel.Tag = "Recibo.Nuevo"
        End If
    End Sub
    Public Overrides Sub Cargado()
        ' Sets which control type the base class uses for searching, here ucRecibos.
        Tipo_ucControlBusqueda = GetType(ucRecibos)
        Dim ReenviarMensajes As New MenuItem
        ReenviarMensajes.Header = "Reenviar Mensaje"
        AddHandler ReenviarMensajes.Click, AddressOf ReenviarMensaje
        ' An existing context menu is reused and the new item is appended, so items already on the
        ' grid are kept.
        If gcMensajes.ContextMenu Is Nothing Then gcMensajes.ContextMenu = New ContextMenu
        gcMensajes.ContextMenu.Items.Add(ReenviarMensajes)
    End Sub

    Private Sub ReenviarMensaje(sender As Object, e As RoutedEventArgs)
        ' Nothing happens when no grid row is current.
        Dim MensajeActual As bdGestionSeltefen.mensajes = gcMensajes.CurrentItem
        If Not MensajeActual Is Nothing Then
            Dim MensajeNuevo As New bdGestionSeltefen.mensajes
            With MensajeNuevo
                .Cuenta = MensajeActual.Cuenta
                ' The recipient is Telefono1 if it is a valid Spanish mobile number, otherwise
                ' Telefono2 if that one is, otherwise the original message's recipient.
                If ra.polizassg.Tomador.Telefono1.EsNumeroTelefonoMovilEspañolValido Then
                    .Destinatario = ra.polizassg.Tomador.Telefono1
                Else
                    If ra.polizassg.Tomador.Telefono2.EsNumeroTelefonoMovilEspañolValido Then
                        .Destinatario = ra.polizassg.Tomador.Telefono2
                    Else
                        .Destinatario = MensajeActual.Destinatario
                    End If
                End If
                ' The creation time is taken from the database through AhoraMysql, not from the
                ' local clock.
                .FechaCreacion = bbdd.AhoraMysql(bd)
                .Mensaje = MensajeActual.Mensaje
                .Aplicacion = "RECIBOS"
                ' Links the new message to this receipt under the "RECIBOS" application tag.
                .idAplicacion = ra.idRecibo
                .idUsuario = Utilidades.dsc.idUsuario
            End With
            If DXMessageBox.Show("¿Está seguro de querer reenviar este mensaje al " & MensajeNuevo.Destinatario & "?", "Atención", MessageBoxButton.YesNo) = MessageBoxResult.Yes Then
                ' The copy is added to the context only after the user confirms. It is then saved
                ' through Guardar, and the control is refreshed so the new row appears in the
                ' grid.
                bd.mensajes.AddObject(MensajeNuevo)
                MyBase.Guardar(sender, Nothing, True, True, 0)
                MyBase.RefrescaUC(False, False)
            End If
        End If
    End Sub

End Class
