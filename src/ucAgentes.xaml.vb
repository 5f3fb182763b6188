' Lists insurance agents in a grid and runs bulk actions on the selected rows: emailing agents, or
' agents with their subagents, moving a portfolio, and exporting settled receipts to Excel. The
' field bd is set only by ObtieneBD, and every query, the permission lookup and the email records
' use it, so ObtieneBD must run before the rest. Searches go from EstableceDCPrincipal or the
' search button to ObtieneAgentesAsync. That method reads the search box and the include-all
' checkbox, calls ObtieneAgentes and binds the result to both the grid and DataContext. Actions
' arrive through the EjecutarAccion event with the idAccion values set up in
' EstableceDataContextSecundarios.
Imports bdGestionSeltefen
Imports tsl5.Extensiones
Imports tsWPF
Imports System.Data.Objects
Imports System.Data.Objects.SqlClient
Imports DevExpress.Xpf.Core
Imports System.Text.RegularExpressions
Imports DevExpress.Xpf.Docking
Imports DevExpress.Xpf.Editors
Imports tsWPF.Utilidades
Imports System.Linq.Dynamic
Imports System.Windows

Public Class ucAgentes
    Inherits tsWPF.tsUserControl

    Dim bd As gestionseltefenEntities

    Public Overrides ReadOnly Property idRegistroAplicacionActual As String
        Get
            Return "Agentes"
        End Get
    End Property

    Public Overrides ReadOnly Property DescripcionRegistro As String
        Get
            Return "Agentes"
        End Get
    End Property

    Public Overrides ReadOnly Property NombreTablaBase As String
        Get
            Return "agentes"
        End Get
    End Property

    Public Overrides Sub EstableceDataContextSecundarios(Optional Background As Boolean = False)
        'Acciones
        If ContenedorAplicacion.cbAcciones.ItemsSource Is Nothing Then
            Dim ldi As New List(Of tsWPF.Accion)
            ldi.Add(New tsWPF.Accion With {.idAccion = 1, .Descripcion = "ENVÍA CORREO A AGENTES"})
            ldi.Add(New tsWPF.Accion With {.idAccion = 4, .Descripcion = "ENVÍA CORREO A AGENTES/SUBAGENTES (OMITE EMAILS DUPLICADOS)"})
            ldi.Add(New tsWPF.Accion With {.idAccion = 2, .Descripcion = "CAMBIAR CARTERA DE UN AGENTE A OTRO"})
            ldi.Add(New tsWPF.Accion With {.idAccion = 3, .Descripcion = "EXCEL DE RECIBOS LIQUIDADOS A AGENTES ENTRE FECHAS"})
            ContenedorAplicacion.cbAcciones.ItemsSource = ldi
            ContenedorAplicacion.beAcciones.EditValue = (From c In ldi Select c.idAccion).First
        End If
    End Sub

    Public Overrides Sub EstableceTitulo()
        docpanel.Caption = "Agentes"
    End Sub

    Public Overrides Sub Cargado()
        HabilitarRefresco = True
        ' Registers gc as the grid whose selected rows the actions read, then builds its columns
        ' from the properties of the agentes type.
        GridSeleccion = gc

        Dim tp As Type = GetType(agentes)
        gc.AgregaTodosCampos(tp, False, True)
    End Sub

    Dim _CamposBusquedaNumericos As String()
    ''' <summary>
    ''' Text searches match against these three fields. _CamposBusquedaNumericos is passed nowhere,
    ''' so no numeric fields take part in the search.
    ''' </summary>
    Dim _CamposBusquedaAlfabeticos As String() = {"Nombre", "Codigo", "Email"}

    Private Sub ucAgentes_Enlazar(Celda As DevExpress.Xpf.Grid.EditGridCellData, Defecto As Boolean) Handles Me.Enlazar
        ' Opens the detail view for the grid's current row, not for every selected row.
        Dim idAgente As Integer = DirectCast(gc.CurrentItem, agentes).idAgente
        AbrirAp(New ucAgente(idAgente), "")
    End Sub

    Public Overrides Function EstableceDCPrincipal(Optional Background As Boolean = False, Optional FuerzaNuevo As Boolean = False, Optional Refrescar As Boolean = False) As tsWPF.Comun.EstadosAplicacion
        ' A plain call with neither flag set runs no query and leaves the grid unchanged.
        ' ObtieneAgentesAsync is an Async Sub, so this method returns before the list has loaded.
        If Background OrElse Refrescar Then
            ObtieneAgentesAsync(bd, Background)
        End If

        Return tsWPF.Comun.EstadosAplicacion.ConsultaLecturaEscritura
    End Function

    Public Overrides Function ObtieneBD() As Object
        bd = gestionseltefenEntities.NuevoContexto(False, False, True, Nothing, True, Nothing)
        Return bd
    End Function

    Public Overrides Function ObtienePermisos() As tsWPF.Permisos
        ' Needs bd, so it only works after ObtieneBD has created the context.
        Return bdGestionSeltefen.Utilidades.ObtienePermisos(bd, "AP.AGENTES", bdGestionSeltefen.Utilidades.dsc.idUsuario)
    End Function

    Private Sub BtBuscar_Click(sender As Object, e As RoutedEventArgs)
        ObtieneAgentesAsync(bd, False)
    End Sub

    ''' <summary>
    ''' The query always runs against the field bd, whatever object is passed as DataContext. An
    ''' empty search text returns every agent, and without IncluirBajas only rows with no FechaBaja
    ''' are kept.
    ''' </summary>
    Public Function ObtieneAgentes(ByRef DataContext As Object, BackGround As Boolean, TextoBusqueda As String, IncluirBajas As Boolean) As List(Of agentes)
        Dim ldrs As New List(Of agentes)
        Dim intentos As Integer

' The whole query is rebuilt on each attempt: one try plus up to three retries, then the last
' error is passed on to the caller.
reintento:
        Try
            ' A one-element array holding Nothing, handed to the dynamic-LINQ Where along with the
            ' expression string.
            Dim parametros(0) As Object
            Dim Where As IQueryable(Of agentes)
            If TextoBusqueda <> "" Then
                ' Builds a dynamic expression over Nombre, Codigo and Email, joined with "and",
                ' which the string-based Where from System.Linq.Dynamic then applies.
                Dim ComparacionBusqueda = GeneraExpresionBusqueda(TextoBusqueda, Nothing, _CamposBusquedaAlfabeticos, Nothing, Nothing, "and")
                Where = DirectCast(bd.agentes, IQueryable(Of agentes)).Where(ComparacionBusqueda, parametros)
            Else
                Where = bd.agentes.AsQueryable
            End If
            If Not IncluirBajas Then
                Where = Where.Where(Function(x) x.FechaBaja.HasValue = False)
            End If
            ' ToList is where the database is actually queried, so connection or query errors
            ' appear here and trigger the retry.
            ldrs = Where.ToList
        Catch ex As Exception
            intentos += 1
            If intentos > 3 Then
                Throw
            Else
                GoTo reintento
            End If
        End Try
        Return ldrs
    End Function

    Private Sub ucAgentes_EjecutarAccion(sender As Object, e As DevExpress.Xpf.Bars.ItemClickEventArgs, idAccion As Integer) Handles Me.EjecutarAccion
        Try
            Select Case idAccion
                Case = 1 'ENVÍA CORREO A agentes
                    ' Keeps only selected agents whose trimmed email is non-empty and valid, so an
                    ' agent with no address is skipped without any warning.
                    Dim ldr = From c In gc.ElementosSeleccionados.Cast(Of agentes).ToList Where c.Email IsNot Nothing AndAlso c.Email.Trim <> "" AndAlso c.Email.Trim.EsEmailValido
                    If ldr.Count = 0 Then
                        DXMessageBox.Show("Seleccione al menos un agente con un email válido", "Atención")
                        Exit Select
                    End If
                    Dim Correo As dxwEnvioCorreo
                    ' A single agent pre-fills the recipient with that agent's address. More than
                    ' one agent shows the "** VARIOS **" marker, which the loop below swaps for
                    ' each agent's own email.
                    If ldr.Count = 1 Then
                        Correo = New dxwEnvioCorreo(ldr.First.Email, "", "", "", "", "")
                    Else
                        Correo = New dxwEnvioCorreo("** VARIOS **", "", "", "", "", "")
                    End If

                    If Correo.ShowDialog Then
                        DXSplashScreen.Show(Of SplashScreenJalberen)(startLocation:=WindowStartupLocation.CenterScreen)
                        DXSplashScreen.SetState("Generando correo, por favor espere ...")

                        ' First throws if no mail account has this code; the outer Catch then
                        ' closes the splash and shows the error.
                        Dim CuentaCorreo = (From c In bd.cuentascorreo Where c.Codigo = "SEG.GENERALES").First
                        For Each agente In ldr
                            Dim Destinatario = Correo._Destinatarios
                            ' The marker is compared case-insensitively. If the user replaced it
                            ' with a real address, every selected agent's message goes to that
                            ' same address.
                            If Destinatario.ToUpper = "** VARIOS **" Then Destinatario = agente.Email
                            ' Each $AGENTE$ placeholder, in any letter case, becomes the agent's
                            ' name, and the body's CRLF line breaks become HTML <br /> tags.
                            Dim Asunto As String = Regex.Replace(Correo._Asunto, "\$AGENTE\$", agente.Nombre, RegexOptions.IgnoreCase)
                            Dim Cuerpo As String = Regex.Replace(Correo._Cuerpo, "\$AGENTE\$", agente.Nombre, RegexOptions.IgnoreCase).Replace(vbCrLf, "<br />")
                            correos.GeneraRegistroCorreo(bd, Asunto, Cuerpo, CuentaCorreo, Destinatario, Correo._CC, Correo._BCC, Nothing, False, "", "")
                        Next
                    End If
                Case = 2 'CAMBIAR CARTERA DE UN AGENTE A OTRO
                    Dim dxwCambiarCarteraAgente As New dxwCambioAgenteRecPol
                    dxwCambiarCarteraAgente.ShowDialog()
                Case = 3 'EXCEL DE RECIBOS LIQUIDADOS A agentes ENTRE FECHAS
                    Dim Fechas As New dxwIntervaloFechas
                    If Fechas.ShowDialog Then
                        DXSplashScreen.Show(Of SplashScreenJalberen)(startLocation:=WindowStartupLocation.CenterScreen)
                        DXSplashScreen.SetState("Generando Excel, por favor espere ...")
                        Dim idsAgentes = (From c As agentes In gc.ElementosSeleccionados Select c.idAgente).ToList

                        ' The filters are only composed here. Both date bounds are optional and
                        ' inclusive, so giving only FechaInicial returns every receipt settled on
                        ' or after that date.
                        Dim lrx = bd.vf_recibosextendidos.Where(Function(x) idsAgentes.Contains(x.idAgente))
                        If Fechas.FechaInicial.HasValue Then lrx = lrx.Where(Function(x) x.FechaLiquidacionAgente >= Fechas.FechaInicial.Value)
                        If Fechas.FechaFinal.HasValue Then lrx = lrx.Where(Function(x) x.FechaLiquidacionAgente <= Fechas.FechaFinal.Value)

                        Dim listadoExportar = (From rec In lrx Select rec.CodigoRecibo, rec.NumeroPoliza, rec.Ramo, Compañia = rec.Compania, rec.Agente, Subagente = rec.SubAgente, rec.FechaBaja, rec.CausaBaja, rec.TotalRecibo, PorcentajeComisiónAgente = rec.PorcentajeComisionAgente, ComisiónAgente = rec.ComisionAgente, FechaLiquidaciónAgente = rec.FechaLiquidacionAgente).ToList
                        Dim exc = IEnumerableAExcel(listadoExportar)

                        ' The splash closes before the save dialog opens. If the user cancels the
                        ' dialog, the generated workbook is discarded.
                        DXSplashScreen.Close()
                        Dim sf As New Microsoft.Win32.SaveFileDialog
                        sf.Filter = "Fichero xlsx (*.xlsx|*.xlsx"
                        sf.DefaultExt = ".xlsx"
                        sf.FileName = "RecibosLiquidadosAAgentes.xlsx"
                        If sf.ShowDialog Then
                            IO.File.WriteAllBytes(sf.FileName, exc)
                            Process.Start(sf.FileName)
                        End If
                    End If
                Case = 4 'ENVÍA CORREO A agentes Y SUBAGENTES (OMITE DUPLICADOS)
                    Dim ldr = From c In gc.ElementosSeleccionados.Cast(Of agentes).ToList Where c.Email IsNot Nothing AndAlso c.Email.Trim <> "" AndAlso c.Email.Trim.EsEmailValido
                    If ldr.Count = 0 Then
                        DXMessageBox.Show("Seleccione al menos un agente con un email válido", "Atención")
                        Exit Select
                    End If
                    Dim Correo As dxwEnvioCorreo
                    If ldr.Count = 1 Then
                        Correo = New dxwEnvioCorreo(ldr.First.Email, "", "", "", "", "")
                    Else
                        Correo = New dxwEnvioCorreo("** VARIOS **", "", "", "", "", "")
                    End If

                    If Correo.ShowDialog Then
                        DXSplashScreen.Show(Of SplashScreenJalberen)(startLocation:=WindowStartupLocation.CenterScreen)
                        DXSplashScreen.SetState("Generando correo, por favor espere ...")

                        Dim CuentaCorreo = (From c In bd.cuentascorreo Where c.Codigo = "SEG.GENERALES").First
                        ' Holds every address already used in this run. Contains matches exact
                        ' strings, so addresses that differ only in letter case count as
                        ' different.
                        Dim destinatarios As New List(Of String)
                        For Each agente In ldr
                            Dim Destinatario As String = Correo._Destinatarios
                            If Destinatario.ToUpper = "** VARIOS **" Then Destinatario = agente.Email
                            ' An agent whose address was already used gets no message. With a
                            ' single fixed recipient, only the first agent produces a record.
                            If Not destinatarios.Contains(Destinatario) Then
                                destinatarios.Add(Destinatario)
                                Dim Asunto As String = Regex.Replace(Correo._Asunto, "\$AGENTE\$", agente.Nombre, RegexOptions.IgnoreCase)
                                Dim Cuerpo As String = Regex.Replace(Correo._Cuerpo, "\$AGENTE\$", agente.Nombre, RegexOptions.IgnoreCase).Replace(vbCrLf, "<br />")
                                correos.GeneraRegistroCorreo(bd, Asunto, Cuerpo, CuentaCorreo, Destinatario, Correo._CC, Correo._BCC, Nothing, False, "", "")
                            End If

                            ' Subagents are visited for each agent, including agents whose own
                            ' message was skipped as a duplicate. Example: an agent and a subagent
                            ' that share one address produce one record in total.
                            For Each sa In agente.subagentes
                                Dim Destinatariosa As String = Correo._Destinatarios
                                If Destinatariosa.ToUpper = "** VARIOS **" Then Destinatariosa = sa.Email
                                ' The validity check always looks at the subagent's own Email,
                                ' even when a fixed recipient replaces it.
                                If destinatarios.Contains(Destinatariosa) OrElse Not sa.Email.EsEmailValido Then Continue For

                                destinatarios.Add(Destinatariosa)
                                Dim Asuntosa As String = Regex.Replace(Correo._Asunto, "\$AGENTE\$", sa.Nombre, RegexOptions.IgnoreCase)
                                Dim Cuerposa As String = Regex.Replace(Correo._Cuerpo, "\$AGENTE\$", sa.Nombre, RegexOptions.IgnoreCase).Replace(vbCrLf, "<br />")
                                correos.GeneraRegistroCorreo(bd, Asuntosa, Cuerposa, CuentaCorreo, Destinatariosa, Correo._CC, Correo._BCC, Nothing, False, "", "")
                            Next
                        Next
                    End If
            End Select

            ' Closes the splash opened by cases 1, 3 or 4 after a normal finish. Case 2 never
            ' opens one.
            If DXSplashScreen.IsActive Then DXSplashScreen.Close()

        Catch ex As Exception
            If DXSplashScreen.IsActive Then DXSplashScreen.Close()
            ErrorNoControladoAp(Me, ex)
            DXMessageBox.Show(ex.Message, "Error")
        End Try
    End Sub

    Private Sub ucAgentes_BotonNuevoPulsado() Handles Me.BotonNuevoPulsado
        ' Nothing as the id opens the detail view for a new agent.
        AbrirAp(New ucAgente(Nothing), "")
    End Sub

    Public Async Sub ObtieneAgentesAsync(bd As gestionseltefenEntities, Background As Boolean)
        Try
            Dim lr As New List(Of agentes)
            'Prepara textos búsqueda
            Dim TextoBusqueda As String = teBusqueda.Text.Trim
            Dim IncluirBajas As Boolean = Me.cbIncluirTodos.IsChecked.Value

            If Background Then
                ' In background mode the container is disabled while the query runs on the thread
                ' pool. The Finally block re-enables it on every path.
                Me.ContenedorAplicacion.IsEnabled = False
                Await Task.Run(Sub() lr = ObtieneAgentes(bd, Background, TextoBusqueda, IncluirBajas))
            Else
                If Not DXSplashScreen.IsActive Then DXSplashScreen.Show(Of SplashScreenJalberen)(startLocation:=WindowStartupLocation.CenterScreen)
                DXSplashScreen.SetState("Buscando Agentes ...")
                ' In foreground mode the query runs on the UI thread behind a splash, and an open
                ' splash is reused instead of shown twice.
                lr = ObtieneAgentes(bd, Background, TextoBusqueda, IncluirBajas)
            End If

            ' The same list becomes both the grid source and DataContext, so both always show the
            ' result of the latest search.
            gc.ItemsSource = lr
            DataContext = lr
        Catch ex As Exception
            If DXSplashScreen.IsActive Then DXSplashScreen.Close()
            DXMessageBox.Show(ex.Message, "Error")
        Finally
            Me.ContenedorAplicacion.IsEnabled = True
            If DXSplashScreen.IsActive Then DXSplashScreen.Close()
        End Try
    End Sub
End Class
