' Lists active receipts whose policyholder has no phone numbers or no email, and sends each
' selected agent or subagent an Excel sheet of those policyholders, asking them to fill in the
' missing data. EstableceDCPrincipal sets the data-context flag and starts ObtieneRecibosAsync,
' which runs ObtieneRecibos (with retries) and then ObtieneRecibosFaltanDatos, and binds the
' result to the grid. Action 1 passes the selected rows to GeneraAvisoAgenteSubAgente, which
' stores files, follow-up records and mail records through the shared bd context created in
' ObtieneBD. _TipoGeneracion is read from the OPAR tag of OtrosParametros and picks both the query
' and the action branch.
Imports bdGestionSeltefen
Imports tsl5.Datos
Imports tsl5.Extensiones
Imports System.Reflection.BindingFlags
Imports DevExpress.XtraPrinting
Imports DevExpress.XtraReports.UI
Imports DevExpress.XtraPrinting.Export.Pdf
Imports tsl5.FuncionesTexto
Imports DevExpress.XtraRichEdit
Imports tsWPF.Utilidades
Imports tsWPF
Imports Microsoft.Win32
Imports System.Data.Objects.SqlClient
Imports System.Data.Objects
Imports tsl5
Imports DevExpress.Mvvm.DataAnnotations
Imports DevExpress.Xpf.Grid
Imports tsWPF.modExtensiones
Imports DevExpress.XtraRichEdit.Import.Doc
Imports DevExpress.Xpf.Core

Imports DevExpress.Office.Utils

Public Class ucComunicacionesConAgentes

    ''' <summary>
    ''' One row per mail generated. The list of these rows becomes the summary spreadsheet through
    ''' IEnumerableAExcel.
    ''' </summary>
    Private Class CorreoEnviado
        Public Property Agente As String
        Public Property Subagente As String
        Public Property EmailDestino As String
        Public Property NumeroAsegurados As Integer
    End Class

#Region "Variables Locales"
    ''' <summary>
    ''' Entity context replaced on each ObtieneBD call, and used by every query and save in this
    ''' control.
    ''' </summary>
    Dim bd As gestionseltefenEntities
    ''' <summary>
    ''' Stays False until the first EstableceDCPrincipal call; until then ObtieneRecibosAsync loads
    ''' nothing.
    ''' </summary>
    Dim DataContextEstablecido As Boolean
    ''' <summary>
    ''' Only Correo_Solicitud_Datos_Asegurados is handled. For any other value the query returns
    ''' Nothing and action 1 does nothing.
    ''' </summary>
    Dim _TipoGeneracion As recibos.TipoGeneracionEnum

#End Region

#Region "Redefinidos"
    Public Overrides ReadOnly Property idRegistroAplicacionActual As String
        Get
            ' The lowercased OPAR value is appended, so each generation type gets its own
            ' registration key.
            Return "GeneracionComunicacionesAAgentes" + tsWPF.Rutinas.Ttagi(OtrosParametros, "OPAR", "|").ToLower
        End Get
    End Property


    Public Overrides ReadOnly Property DescripcionRegistro As String
        Get
            Return "Generación Comunicaciones a Agentes"
        End Get
    End Property

    Public Overrides ReadOnly Property NombreTablaBase As String
        Get
            Return "vf_recibosextendidos"
        End Get
    End Property



    '****************************************************************************************************************************
    Private Sub ucComunicacionesConAgentes_EjecutarAccion(sender As Object, e As DevExpress.Xpf.Bars.ItemClickEventArgs, idAccion As Integer) Handles Me.EjecutarAccion
        ' Action 1 is the only action, and EstableceDCPrincipal registers it.
        Select Case idAccion
            Case 1
                Try
                    ' Works on the grid selection, not on the whole loaded list.
                    Dim lr As List(Of vf_recibosextendidos) = gc.ElementosSeleccionados.Cast(Of vf_recibosextendidos).ToList
                    If lr.Count > 0 Then
                        Select Case _TipoGeneracion
                            Case recibos.TipoGeneracionEnum.Correo_Solicitud_Datos_Asegurados

                                GeneraAvisoAgenteSubAgente(lr)

                        End Select
                    Else
                        DXMessageBox.Show("Debe seleccionar primero algún recibo del que enviar información al Agente", "Atención")
                    End If


                Catch ex As Exception
                    ' GeneraAvisoAgenteSubAgente rethrows its errors wrapped, so they are logged
                    ' and shown here.
                    If DXSplashScreen.IsActive Then DXSplashScreen.Close()
                    ErrorNoControladoAp(Me, ex)
                    DXMessageBox.Show(ex.Message, "Error")
                    Return
                End Try
        End Select

    End Sub

    Private Sub GeneraAvisoAgenteSubAgente(lr As List(Of vf_recibosextendidos))


        Dim lBloqueRecibos As List(Of IGrouping(Of Integer?, vf_recibosextendidos))

        Try


            ' Answering No leaves everything unchanged and shows no splash screen.
            If DXMessageBox.Show("Atención se van a enviar emails a los agentes/subagentes  ¿Desea Continuar?", "Atencion", System.Windows.MessageBoxButton.YesNo) = System.Windows.MessageBoxResult.Yes Then

                DXSplashScreen.Show(Of tsWPF.SplashScreenJalberen)(WindowStartupLocation.CenterScreen)
                DXSplashScreen.SetState("Generando correos ...")

                ' Receipts are grouped by nullable agent id, so receipts without an agent form
                ' their own group keyed Nothing.
                lBloqueRecibos = lr.GroupBy(Function(x) x.idAgente).ToList


                ' Each First throws if the mail account, the current user or the attachment
                ' enumeration is missing; the outer Catch then stops the whole run before any mail
                ' is generated.
                Dim cta As cuentascorreo = bd.cuentascorreo.First(Function(x) x.Codigo = "SEG.GENERALES")
                Dim Remite As String = bd.usuarios.First(Function(x) x.idUsuario = dsc.idUsuario).email
                Dim idTipoFichero As Integer = bd.enumeraciones.First(Function(X) X.Codigo = "TIPFIC.ADJCOR").idEnumeracion
                Dim NumeroCorreosGenerados As Integer = 0
                Dim lAgentesNotificados As New List(Of CorreoEnviado) From {}
                For Each Agente In lBloqueRecibos
                    ' Each distinct agent and subagent pair gets one mail. For example, agent 5
                    ' with receipts for subagents Nothing, 7 and 7 gives two mails: one for the
                    ' agent alone, and one for subagent 7 covering two receipts.
                    For Each AgenteSubagente In Agente.GroupBy(Function(x) x.idSubAgente_Especial).ToList
                        ' An error inside one pair is logged by the inner Catch and that pair is
                        ' skipped, so the other pairs are still processed.
                        Try

                            ' Keeps the first receipt of each policyholder CIF, so the sheet has
                            ' one row per policyholder. Three receipts from two policyholders give
                            ' two rows.
                            Dim le As List(Of ListadoAsegurados) = (From x In AgenteSubagente.GroupBy(Function(x) x.CIFTomador).Select(Function(x) x.First) Select x.AListadoAsegurados()).ToList
                            Dim Fichero As Byte() = le.IEnumerableAExcel
                            Dim idAgente As Integer? = AgenteSubagente.First.idAgente
                            Dim Agente_ As agentes = bd.agentes.First(Function(x) x.idAgente = idAgente)
                            ' The agent's email is the default; a subagent's email replaces it
                            ' only when it is not empty.
                            Dim EmailDestino As String = Agente_.Email.NothingAVacio
                            Dim DescripcionDestino As String = Agente_.Codigo
                            Dim idSubAgente As Integer? = AgenteSubagente.First.idSubAgente_Especial

                            If idSubAgente IsNot Nothing Then ' Si esta informado el subagente lo buscamos por si este tiene email
                                Dim SubAgente As subagentes = bd.subagentes.First(Function(x) x.idSubagente = idSubAgente)
                                DescripcionDestino &= "-" & SubAgente.Codigo
                                If SubAgente.Email.NothingAVacio <> "" Then
                                    EmailDestino = SubAgente.Email
                                End If
                            End If
                            Dim Descripcion As String = "Listado Asegurados sin Teléfono/Email (" & Now.Date.ToString("dd-MM-yyyy") & ") Agente: " & DescripcionDestino
                            Dim Msg As String = "Distinguidos Sres., estamos actualizando nuestra base de datos y para ello necesitamos vuestra ayuda, para ello, le remitimos un archivo excel del cual rogamos nos cumplimente los datos faltantes (Teléfonos/Email) de los asegurados y nos lo remita a " & Remite & " a la mayor brevedad posible.<br /><br /> Muchas gracias y reciba un cordial saludo."

                            ' If the address list is not valid, the mail goes to the sender
                            ' instead and the subject notes the missing address.
                            If Not EmailDestino.EsListaEmailsValida Then
                                EmailDestino = Remite
                                Descripcion &= " (Agente/Subagente " & DescripcionDestino & " sin correo)"
                            End If

                            ' Generamos primero el fichero
                            Dim Fichero_ As New ficheros With {
                               .idTipo = idTipoFichero,
                                .NombreFichero = "RecibosSinTelefonoOEmail " & AgenteSubagente.First.CodigoAgente & ".xlsx",
                                .Descripcion = "Email Faltan Datos Asegurados",
                                .Fecha = AhoraMysql(bd),
                                .Fichero = Fichero}

                            ' Saving here gives Fichero_ its generated idFichero, which the
                            ' follow-up records and the mail record below link to.
                            bd.ficheros.AddObject(Fichero_)
                            bd.SaveChanges()

                            ' One follow-up record per receipt, not per policyholder. These
                            ' records are not saved here; they go with a later SaveChanges on bd.
                            For Each r In AgenteSubagente
                                Dim g As New gestionesrecibos With {
                                    .idFichero = Fichero_.idFichero
                                }
                                With g
                                    .idRecibo = r.idRecibo
                                    .FormaComunicacion = FormaComunicacionEnum.SMS
                                    .Tipo = TipoGestionEnum.Solicitud_Datos_Asegurados
                                    ' Produces the text "Solicitud Datos Asegurados".
                                    .GestionesRealizadas = TipoGestionEnum.Solicitud_Datos_Asegurados.ToString.Replace("_", " ")
                                    .Fecha = AhoraMysql(bd)
                                    .idUsuario = dsc.idUsuario
                                End With
                                bd.gestionesrecibos.AddObject(g)

                            Next

                            ' Generamos registro de correo
                            correos.GeneraRegistroCorreo(bd, Descripcion, Msg, cta, EmailDestino, "", "", Fichero_.idFichero, False, "", Remite)

                            ' Generamos registro de correo enviado
                            Dim AgenteC As New CorreoEnviado
                            With AgenteC
                                .Agente = AgenteSubagente.First.Agente
                                .Subagente = AgenteSubagente.First.SubAgente
                                .EmailDestino = EmailDestino
                                ' Counts receipts in the group, not deduplicated policyholders:
                                ' three receipts from two policyholders give 3.
                                .NumeroAsegurados = AgenteSubagente.Count
                            End With
                            lAgentesNotificados.Add(AgenteC)

                            ' Counts only pairs that finished without an exception. This is the
                            ' total shown to the user at the end.
                            NumeroCorreosGenerados += 1
                        Catch ex As Exception
                            ErrorNoControladoAp(Me, ex)
                        End Try
                    Next

                Next

                ' The summary sheet is built even when no pair succeeded, in which case the list
                ' is empty.
                Dim dfListadoEmails As Byte() = lAgentesNotificados.IEnumerableAExcel

                '' Generamos el fichero con la relación de los que se han enviado
                Dim FicheroRelacion As New ficheros With {
                               .idTipo = idTipoFichero,
                                .NombreFichero = "ListadoEmailsEnviados.xlsx",
                                .Descripcion = "Emails a agentes solicitando datos asegurados",
                                .Fecha = AhoraMysql(bd),
                                 .Fichero = dfListadoEmails}

                ' Saved first, so the summary mail below can reference FicheroRelacion.idFichero.
                bd.ficheros.AddObject(FicheroRelacion)
                bd.SaveChanges()

                Dim Descripcion_ As String = "Listado de correos enviados a agentes/subagentes solicitando datos"
                ' Generamos registro de correo
                correos.GeneraRegistroCorreo(bd, Descripcion_, Descripcion_, cta, Remite, "", "", FicheroRelacion.idFichero, False, Remite, "")


                If DXSplashScreen.IsActive Then
                    DXSplashScreen.Close()
                End If
                DXMessageBox.Show("Se han generado " & NumeroCorreosGenerados.ToString & " correos.", "Correos Generados")

            End If


        Catch ex As Exception
            If DXSplashScreen.IsActive Then DXSplashScreen.Close()

            ' Wraps the error with the same message so the caller can log it and show it.
            Throw New Exception(ex.Message, ex)
        End Try

    End Sub
    '************************************************************************************************************************************


    Private Sub ucComunicacionesConAgentes_Enlazar(Celda As DevExpress.Xpf.Grid.EditGridCellData, Defecto As Boolean) Handles Me.Enlazar
        ' Link cells open related records: the receipt code opens the receipt and the policy
        ' number opens the policy. Other columns are ignored.
        Dim rec As vf_recibosextendidos = gc.CurrentItem
        Dim idCampo As String = Celda.Column.FieldName.ToLower

        Select Case idCampo
            Case "codigorecibo"
                Dim idRecibo As Integer = rec.idRecibo
                Dim rr As New ucRecibo(Nothing, Nothing, Nothing)
                AbrirAp(New ucRecibo(idRecibo, Nothing, Nothing), "")
            Case "numeropoliza"

                Dim idPoliza As Integer = rec.idPoliza
                AbrirAp(New ucPolizaSG(idPoliza, Nothing, Nothing), "")

        End Select

    End Sub

    Public Overrides Sub EstableceDataContextSecundarios(Optional ByVal Background As Boolean = False)

    End Sub


    Public Overrides Sub EstableceTitulo()

        ' Converts the tag value to the enum, and the caption shows its name with underscores
        ' replaced by spaces.
        _TipoGeneracion = tsl5.Utilidades.Ttagi(OtrosParametros, "OPAR")

        docpanel.Caption = _TipoGeneracion.ToString.Replace("_", " ")

    End Sub

    Public Overrides Sub Cargado()

        ' Columns are generated from every property of the view type.
        gc.AgregaTodosCampos(GetType(vf_recibosextendidos), False, True) 'Agrega todos los campos a Grid        

        HabilitarRefresco = True
        ' The container's selection works on this grid, and selection starts switched on because
        ' action 1 reads ElementosSeleccionados.
        GridSeleccion = gc

        ContenedorAplicacion.btSeleccionar.IsChecked = True

        ContenedorAplicacion.btGuardar.IsVisible = True

    End Sub

    Public Overrides Function ObtieneBD() As Object
        ' A new context on each call, which replaces the field used everywhere else.
        bd = gestionseltefenEntities.NuevoContexto(False, False, True, Nothing, True, Nothing)
        Return bd
    End Function

    Public Overrides Function ObtienePermisos() As tsWPF.Permisos
        ' Starts from the AP.ADMINISTRATIVOS profile, then turns off modify, delete and new, so
        ' the list stays read-only.
        Dim p As tsWPF.Permisos = bdGestionSeltefen.Utilidades.ObtienePermisos(bd, "AP.ADMINISTRATIVOS", dsc.idUsuario)
        p.Modificar = False
        p.Eliminar = False
        p.Nuevos = False
        Return p

    End Function

    Private Function ObtieneRecibos(ByRef DataContext As Object, ByRef Background As Boolean) As List(Of vf_recibosextendidos)
        Dim lr As List(Of vf_recibosextendidos) = Nothing
        Dim errores As Integer = 0
' A failed query is retried from here. It runs at most four times: after the fourth error the
' exception is passed on to the caller.
tag1:
        Try

            ' OPAR is read again on each attempt, so the type is set even if this runs before
            ' EstableceTitulo.
            _TipoGeneracion = tsl5.Utilidades.Ttagi(OtrosParametros, "OPAR")

            Select Case _TipoGeneracion
                Case recibos.TipoGeneracionEnum.Correo_Solicitud_Datos_Asegurados
                    lr = ObtieneRecibosFaltanDatos()
            End Select

        Catch ex As Exception

            errores += 1
            If errores > 3 Then
                Throw
            End If
            GoTo tag1

        End Try

salir:

        Return lr

    End Function


    '************************************************************************************************************************************
    Private Function ObtieneRecibosFaltanDatos() As List(Of vf_recibosextendidos)

        ' The filter keeps receipts that have not expired and have no cancellation date, where
        ' both phones are empty or the email is empty. For example, phone1 "", phone2 "600" and
        ' email "" matches through the email.
        Dim lr As IQueryable(Of vf_recibosextendidos)
        ' Mostramos todos los recibos que tengan el email o los telefonos en blanco y que estén activos

        lr = bd.vf_recibosextendidos _
            .Where(Function(x) x.FechaVencimiento >= Today _
                    And x.FechaBaja.HasValue = False _
                   And (x.Telefono1Tomador = "" And x.Telefono2Tomador = "" _
                        Or x.EmailTomador = ""))

        ' ToList runs the query against the database at this point.
        Return lr.ToList

    End Function
    '************************************************************************************************************************************


    Public Async Sub ObtieneRecibosAsync(bd As gestionseltefenEntities, Background As Boolean, FuerzaBusqueda As Boolean)

        ' As an Async Sub its callers cannot await it, so all errors are handled inside.
        Try
            Dim lr As New List(Of vf_recibosextendidos)

            If DataContextEstablecido Then
                ' In background mode the container is disabled and the query runs on the thread
                ' pool. Otherwise a splash screen shows while the query runs on the calling
                ' thread.
                If Background Then
                    ContenedorAplicacion.IsEnabled = False
                    Await Task.Run(Sub()
                                       lr = ObtieneRecibos(bd, Background)

                                   End Sub)
                Else
                    If Not DXSplashScreen.IsActive Then DXSplashScreen.Show(Of tsWPF.SplashScreenJalberen)(WindowStartupLocation.CenterScreen)
                    DXSplashScreen.SetState("Buscando Recibos ...")

                    lr = ObtieneRecibos(bd, Background)

                End If
                ' Runs after the Await, back on the calling context, and binds the same list to
                ' both the grid and the DataContext.
                gc.ItemsSource = lr

                Me.DataContext = lr
            End If

        Catch ex As Exception

            ErrorNoControladoAp(Me, ex)
            If DXSplashScreen.IsActive Then DXSplashScreen.Close()
            DXMessageBox.Show(ex.Message, "Error")

        Finally

            ' Always re-enables the container and closes any splash screen, whether the load
            ' worked or failed.
            If DataContextEstablecido Then ContenedorAplicacion.IsEnabled = True
            If DXSplashScreen.IsActive Then DXSplashScreen.Close()

        End Try
    End Sub

    '*******************

    Public Overrides Function EstableceDCPrincipal(Optional Background As Boolean = False, Optional FuerzaNuevo As Boolean = False, Optional Refrescar As Boolean = False) As Comun.EstadosAplicacion

        Try

            ' The previous flag value is captured before it is set to True and passed on as
            ' FuerzaBusqueda.
            Dim bc As Boolean = DataContextEstablecido

            DataContextEstablecido = True

            ' Not awaited, so this method returns before the receipts finish loading.
            ObtieneRecibosAsync(bd, Background, bc)

            ' Actions are registered only once, when the container has none yet.
            If ContenedorAplicacion.cbAcciones.ItemsSource Is Nothing Then  'Comprobamos si se han establecido acciones, si no establecemos las de la aplicación

                Dim lAcciones As New Generic.List(Of Accion)
                lAcciones.Add(New Accion With {.idAccion = 1, .Descripcion = "GENERA COMUNICACIÓN DEL RECIBO"})

                ContenedorAplicacion.cbAcciones.ItemsSource = lAcciones
                ContenedorAplicacion.beAcciones.EditValue = lAcciones.First.idAccion
            End If

            ' Both the success path and the error path report AplicacionPrincipal.
            Return Comun.EstadosAplicacion.AplicacionPrincipal   ' Cargagos DataContex Principal

        Catch ex As Exception

            ErrorNoControladoAp(Me, ex)
            If DXSplashScreen.IsActive Then DXSplashScreen.Close()
            DXMessageBox.Show(ex.Message, "Error")
            Return Comun.EstadosAplicacion.AplicacionPrincipal   ' Cargagos DataContex Principal

        End Try

    End Function

#End Region

End Class
