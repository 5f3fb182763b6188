' Presents a grid of policyholders to target for cross-selling, and queues either template e-mails
' or campaign SMS messages for the rows the user selects. On opening, the OPAR parameter picks the
' mode. Empty means e-mail, where a template is chosen; any other value means SMS, where a
' campaign is chosen or created. That choice fixes the single action the container offers. A
' search takes the branches ticked in the included and excluded grids and finds holders with a
' live policy in an included branch and none in an excluded one. It builds one row per holder,
' with agent details and a count of earlier contacts. Running the action writes one mail record
' with a merged PDF per selected row, or one message row per distinct mobile number, tagged so the
' next search counts them.
Imports DevExpress.Xpf.Grid
Imports DevExpress.Xpf.LayoutControl
Imports System.Data.Objects
Imports bdGestionSeltefen.gestionseltefenEntities
Imports System.Data.Objects.SqlClient
Imports DevExpress.Xpf.Bars
Imports DevExpress.Xpf.Core
Imports System.Windows
Imports System.Windows.Controls
Imports tsWPF
Imports bdGestionSeltefen
Imports tsl5
Imports tsl5.Extensiones

Public Class ucVentaCruzada

    ''' <summary>
    ''' Tag suffix for mails: the template's Codigo, or its id as text when Codigo is empty. Both
    ''' the send action and the sent-mail count use it.
    ''' </summary>
    Private CodigoPlantilla As String
    ' The template chosen when the screen opened, which the e-mail action merges.
    Private idPlantillaElegida As Integer

    ''' <summary>
    ''' Context created in ObtieneBD; the queries and saves in this screen go through it.
    ''' </summary>
    Private bd As gestionseltefenEntities

    ''' <summary>
    ''' Mode read from the OPAR parameter: empty selects e-mail with templates, any other value
    ''' selects SMS campaigns.
    ''' </summary>
    Private _Tipo As String
    ''' <summary>
    ''' Description of the chosen campaign. It is stored as Aplicacion on queued messages and used
    ''' to count earlier ones.
    ''' </summary>
    Private _Campanna As String

#Region "Overrides"

    ''' <summary>
    ''' Fixed identifiers the base screen reads: record key, description and base table.
    ''' </summary>
    Public Overrides ReadOnly Property idRegistroAplicacionActual As String
        Get
            Return "VentaCruzada"
        End Get
    End Property

    Public Overrides ReadOnly Property DescripcionRegistro As String
        Get
            Return "Entidades"
        End Get
    End Property

    Public Overrides ReadOnly Property NombreTablaBase As String
        Get
            Return "entidades"
        End Get
    End Property

    Public Overrides Sub EstableceDataContextSecundarios(Optional Background As Boolean = False)

    End Sub

    Public Overrides Sub EstableceTitulo()
        docpanel.Caption = "Listado de Clientes para ventas cruzadas"
    End Sub

    ''' <summary>
    ''' Hides the container's status item and turns off refresh for this screen.
    ''' </summary>
    Public Overrides Sub Cargado()
        ContenedorAplicacion.siEstado.IsVisible = False
        HabilitarRefresco = False
    End Sub

    ''' <summary>
    ''' Runs the mode's selection dialog and prepares the single available action. Cancelling
    ''' removes the panel and reports an empty state instead of data.
    ''' </summary>
    Public Overrides Function EstableceDCPrincipal(Optional Background As Boolean = False, Optional FuerzaNuevo As Boolean = False, Optional Refrescar As Boolean = False) As Comun.EstadosAplicacion

        _Tipo = Ttagi(OtrosParametros, "OPAR")

        ' Both branch grids share one list sorted by description, so each branch appears in both
        ' grids for independent selection.
        Dim Lista = bd.ramos.OrderBy(Function(x) x.Descripcion).ToList
        gcRamosE.ItemsSource = Lista
        gcRamosI.ItemsSource = Lista

        If _Tipo = "" Then

            Dim ListaPlantillas = bd.plantillas _
                .Where(Function(x) x.enumeraciones.Codigo = "GRUPLA.VENCRU") _
                .OrderBy(Function(y) y.Descripcion).ToList

            Dim dialogo = New dxwPlantillas(ListaPlantillas)

            If dialogo.ShowDialog = True Then
                Dim p = ListaPlantillas.First(Function(x) x.idPlantilla = dialogo.idPlantilla)
                idPlantillaElegida = p.idPlantilla
                ' NothingAVacio lets a null Codigo count as empty, so the id is used instead.
                If p.Codigo.NothingAVacio <> "" Then
                    CodigoPlantilla = p.Codigo
                Else
                    CodigoPlantilla = p.idPlantilla.ToString
                End If
                ' Actions are only installed when the shared combo has none, and the first one is
                ' preselected.
                If ContenedorAplicacion.cbAcciones.ItemsSource Is Nothing Then
                    Dim acciones = New List(Of Accion)
                    acciones.Add(New Accion With {.idAccion = 1, .Descripcion = $"ENVIAR EMAIL {p.Descripcion}"})
                    ContenedorAplicacion.cbAcciones.ItemsSource = acciones
                    ContenedorAplicacion.beAcciones.EditValue = acciones.First.idAccion
                End If
                Return Comun.EstadosAplicacion.Datos
            Else
                dm.DockController.RemovePanel(docpanel)
                Return Comun.EstadosAplicacion.Vacio
            End If
        Else

            Dim ListaCampannas = bd.enumeraciones _
                .Where(Function(x) x.gruposenumeraciones.Grupo = "CAMPSMS") _
                .OrderBy(Function(y) y.Codigo).ToList

            Dim dialogo = New dxwCampannas(ListaCampannas)

            If dialogo.ShowDialog = True Then
                _Campanna = dialogo.Campaña

                ' A typed name that matches no existing description becomes a new campaign;
                ' picking an existing one adds nothing.
                If Not ListaCampannas.Any(Function(x) x.Descripcion = _Campanna) Then

                    Dim idGrupoEnumeracion = bd.gruposenumeraciones.First(Function(x) x.Grupo = "CAMPSMS").idGrupoEnumeracion
                    Dim IDNumeracion = 1
                    If ListaCampannas.Any Then
                        ' Codes look like CAMPSMS.n. With CAMPSMS.1 and CAMPSMS.4 present the
                        ' maximum suffix is 4, so the new code is CAMPSMS.5. Every code in the
                        ' group must have an integer after its first dot, or the conversion
                        ' throws.
                        IDNumeracion = ListaCampannas.Max(Function(x) CType(x.Codigo.Split(".")(1), Integer)) + 1
                    End If
                    Dim nuevaenumeracion As New bdGestionSeltefen.enumeraciones With {.Codigo = $"CAMPSMS.{IDNumeracion.ToString}", .Descripcion = _Campanna,
                                                                                     .idGrupoEnumeracion = idGrupoEnumeracion}
                    bd.enumeraciones.AddObject(nuevaenumeracion)
                    ' Saved at once so the campaign exists before any messages are queued under
                    ' it.
                    bd.SaveChanges()

                End If

                If ContenedorAplicacion.cbAcciones.ItemsSource Is Nothing Then
                    Dim acciones = New List(Of Accion)
                    acciones.Add(New Accion With {.idAccion = 2, .Descripcion = $"ENVIAR SMS {_Campanna}"})
                    ContenedorAplicacion.cbAcciones.ItemsSource = acciones
                    ContenedorAplicacion.beAcciones.EditValue = acciones.First.idAccion
                End If
                Return Comun.EstadosAplicacion.Datos
            Else
                dm.DockController.RemovePanel(docpanel)
                Return Comun.EstadosAplicacion.Vacio
            End If

        End If

    End Function

    Public Overrides Function ObtieneBD() As Object
        ' Creates the context kept in bd, which the other members here use.
        bd = NuevoContexto(False, False, True, Nothing, True, Nothing)
        Return bd
    End Function

    Public Overrides Function ObtienePermisos() As tsWPF.Permisos
        ' Starts from the user's permissions on AP.SEG-GENERALES and removes delete, modify and
        ' new, leaving the list view-only.
        Dim p = bdGestionSeltefen.Utilidades.ObtienePermisos(bd, "AP.SEG-GENERALES", dsc.idUsuario)
        p.Eliminar = False
        p.Modificar = False
        p.Nuevos = False
        Return p
    End Function

#End Region

    ''' <summary>
    ''' Builds one row per policyholder matching the branch filter. It returns Nothing when the
    ''' foreground check fails and retries the queries on any exception.
    ''' </summary>
    Public Function ObtieneEntidades(ByRef DataContext As Object, BackGround As Boolean, ramosi As List(Of ramos), ramose As List(Of ramos)) As List(Of ve_entidades_venta_cruzada)

        Dim ListaEntidades As New List(Of ve_entidades_venta_cruzada)

        Dim RI = ramosi.Select(Function(x) x.idRamo).ToArray
        Dim RE = ramose.Select(Function(x) x.idRamo).ToArray

        If Not BackGround Then
            ' Foreground searches need both lists non-empty and disjoint. Included {3,5} with
            ' excluded {5} leaves {3} after Except, one item against two, so the search stops with
            ' a message. Background searches skip this check.
            If Not (RI.Count <> 0 AndAlso RE.Count <> 0 AndAlso RI.Except(RE).Count = RI.Count) Then
                If DXSplashScreen.IsActive Then DXSplashScreen.Close()
                DXMessageBox.Show("Debe seleccionar al menos un ramo en excluidos e incluidos, y además no pueden estar repetidos en los 2 listados", "Error")
                Return Nothing
            End If
        End If

        ' Agents and subagents are loaded once into memory and looked up per row. A policy whose
        ' agent is missing makes First throw, which triggers a retry.
        Dim agentes = bd.agentes.ToList
        Dim subagentes = bd.subagentes.ToList
        Dim intentos = 0

Inicio:
        Try
            ' Ids of active policies in an included branch with at least one receipt due today or
            ' later.
            Dim PI = (From x In bd.polizassg
                      Where x.FechaBaja Is Nothing AndAlso RI.Contains(x.idRamo) AndAlso x.recibos.Any(Function(y) y.FechaVencimiento >= Today)
                      Select x.idPoliza).ToArray

            ' All active extended policies come into memory as CIF and id pairs and are matched
            ' against PI there. Grouping by CIF then leaves each holder once.
            Dim CI = (From x In bd.vf_polizasextendidas
                      Where x.FechaBaja Is Nothing
                      Select New With {x.CIFTomador, x.idPoliza}).ToList _
                      .Where(Function(x) PI.Contains(x.idPoliza)) _
                      .Select(Function(x) x.CIFTomador) _
                      .GroupBy(Function(x) x).Select(Function(x) x.FirstOrDefault).ToList

            Dim PE = (From x In bd.polizassg
                      Where x.FechaBaja Is Nothing AndAlso RE.Contains(x.idRamo) AndAlso x.recibos.Any(Function(y) y.FechaVencimiento >= Today)
                      Select x.idPoliza).ToArray

            Dim CE = (From x In bd.vf_polizasextendidas
                      Where x.FechaBaja Is Nothing
                      Select New With {x.CIFTomador, x.idPoliza}).ToList _
                      .Where(Function(x) PE.Contains(x.idPoliza)).ToList _
                      .Select(Function(x) x.CIFTomador).ToList _
                      .GroupBy(Function(x) x).Select(Function(x) x.FirstOrDefault).ToList

            ' Holders with a live included-branch policy and no live excluded-branch one. A holder
            ' with live policies in both an included and an excluded branch drops out.
            Dim CL = CI.Except(CE).ToArray

            If _Tipo = "" Then
                ' Takes every active policy of the listed holders, not only the included-branch
                ' ones, but only those with an e-mail. The group's size becomes NumeroPolizas.
                Dim PL = (From x In bd.vf_polizasextendidas
                          Where x.FechaBaja Is Nothing AndAlso x.EmailTomador <> "" AndAlso CL.Contains(x.CIFTomador)).ToList
                Dim cLista = PL.GroupBy(Function(x) x.CIFTomador).ToList
                Dim CCVC = (From x In bd.entidades Select New With {.idEntidad = x.idEntidad, .CIF = x.CIF}).ToList
                ' Earlier mails sent under this template's tag. The send action writes records
                ' with the same code and the entity id as idAplicacion.
                Dim NCVC = (From x In bd.correos Where x.CodigoAplicacion = "ENTIDADES_VENTACRUZADA_" & CodigoPlantilla Select New With {.idAplicacion = x.idAplicacion}).ToList

                For Each l In cLista

                    ' Distinct insurers of the holder's policies, comma-joined.
                    Dim Compañias = String.Join(",", (From x In l Select x.Compania).Distinct)

                    ' Holder details come from the first policy in the group.
                    Dim Poliza As vf_polizasextendidas = l.First()

                    If Not Poliza Is Nothing Then

                        Dim dato = New ve_entidades_venta_cruzada
                        Dim Agente = agentes.First(Function(x) x.idAgente = l.First.idAgente)
                        Dim SubAgente = If(l.First.idSubAgente.HasValue, subagentes.First(Function(x) x.idSubagente = l.First.idSubAgente), Nothing)


                        dato.Agente = Agente.Nombre
                        dato.CIF = Poliza.CIFTomador
                        dato.Email = Poliza.EmailTomador
                        dato.idAgente = Agente.idAgente
                        dato.EmailAgente = Agente.Email
                        dato.TlfAgente = Agente.Telefono1

                        If SubAgente IsNot Nothing Then
                            dato.SubAgente = SubAgente.Nombre
                            dato.idSubagente = SubAgente.idSubagente
                            dato.EmailSubAgente = SubAgente.Email
                            dato.TlfSubAgente = SubAgente.Email
                        End If

                        dato.NumeroPolizas = l.Count
                        dato.RazonSocial = Poliza.Tomador
                        dato.Telefono1 = Poliza.Telefono1Tomador
                        dato.Telefono2 = Poliza.Telefono2Tomador
                        dato.TelefonoMovilValido = Poliza.TelefonoMovilValido
                        dato.FechaNacimientoTomador = Poliza.FechaNacimientoTomador

                        ' Every listed holder must have an entity with the same CIF, or First
                        ' throws and the whole search is retried.
                        dato.idEntidad = CCVC.First(Function(x) x.CIF = Poliza.CIFTomador).idEntidad
                        ' Counts earlier template mails logged for this entity.
                        dato.NumeroCorreosVentaCruzada = NCVC.AsEnumerable.Count(Function(x) x.idAplicacion = dato.idEntidad)

                        dato.Compañías = Compañias
                        If SubAgente IsNot Nothing Then
                            dato.TlfSubAgente = SubAgente.Telefono
                        End If

                        ListaEntidades.Add(dato)

                    End If

                Next

            Else
                Dim PL = (From x In bd.vf_polizasextendidas
                          Where x.FechaBaja Is Nothing AndAlso CL.Contains(x.CIFTomador)).ToList
                ' Filtered in memory, where VB string comparison treats Nothing as empty, so
                ' policies without a valid mobile number are dropped too. A holder with none
                ' disappears from the list.
                PL = PL.Where(Function(x) x.TelefonoMovilValido <> "").ToList
                Dim cLista = PL.GroupBy(Function(x) x.CIFTomador).ToList
                Dim CCVC = (From x In bd.entidades Select New With {.idEntidad = x.idEntidad, .CIF = x.CIF}).ToList
                ' Messages already queued under this campaign, with their recipients.
                Dim NCVC = (From x In bd.mensajes Where x.Aplicacion = _Campanna Select New With {.idAplicacion = x.idAplicacion, .Destinatario = x.Destinatario}).ToList


                For Each l In cLista


                    Dim Compañias = String.Join(",", (From x In l Select x.Compania).Distinct)


                    Dim Poliza As vf_polizasextendidas = l.First()

                    If Not Poliza Is Nothing Then

                        Dim dato = New ve_entidades_venta_cruzada
                        Dim Agente = agentes.First(Function(x) x.idAgente = l.First.idAgente)
                        Dim SubAgente = If(l.First.idSubAgente.HasValue, subagentes.First(Function(x) x.idSubagente = l.First.idSubAgente), Nothing)

                        dato.Agente = Agente.Nombre
                        dato.CIF = Poliza.CIFTomador
                        dato.Email = Poliza.EmailTomador
                        dato.idAgente = Agente.idAgente
                        dato.EmailAgente = Agente.Email
                        dato.TlfAgente = Agente.Telefono1

                        If SubAgente IsNot Nothing Then
                            dato.SubAgente = SubAgente.Nombre
                            dato.idSubagente = SubAgente.idSubagente
                            dato.EmailSubAgente = SubAgente.Email
                            dato.TlfSubAgente = SubAgente.Email
                        End If

                        dato.NumeroPolizas = l.Count
                        dato.RazonSocial = Poliza.Tomador
                        dato.Telefono1 = Poliza.Telefono1Tomador
                        dato.Telefono2 = Poliza.Telefono2Tomador
                        dato.FechaNacimientoTomador = Poliza.FechaNacimientoTomador
                        dato.TelefonoMovilValido = Poliza.TelefonoMovilValido


                        dato.idEntidad = CCVC.First(Function(x) x.CIF = Poliza.CIFTomador).idEntidad
                        ' Counts this campaign's messages whose recipient equals the holder's
                        ' first phone.
                        dato.NumeroCorreosVentaCruzada = NCVC.AsEnumerable.Count(Function(x) x.Destinatario = dato.Telefono1)

                        dato.Compañías = Compañias
                        If SubAgente IsNot Nothing Then
                            dato.TlfSubAgente = SubAgente.Telefono
                        End If

                        ListaEntidades.Add(dato)

                    End If


                Next

            End If


            gcClientes.ItemsSource = ListaEntidades

            Return ListaEntidades
        Catch ex As Exception
            intentos += 1
            ' The query gets four attempts in total. After the fourth failure the error is passed
            ' on to the caller.
            If intentos > 3 Then
                Throw
            Else
                GoTo Inicio
            End If

        End Try

    End Function

    ''' <summary>
    ''' Reads the selected branches on the UI thread, then runs the search either on a worker with
    ''' the container disabled or inline behind a splash screen. Errors are shown in a message box,
    ''' and the container is re-enabled in every case.
    ''' </summary>
    Public Async Sub ObtieneEntidadesAsync(bd As gestionseltefenEntities, Background As Boolean)

        Try
            Dim Lista As New List(Of ve_entidades_venta_cruzada)
            Dim RamosI = gcRamosI.ElementosSeleccionados.Cast(Of ramos).ToList
            Dim RamosE = gcRamosE.ElementosSeleccionados.Cast(Of ramos).ToList

            If Background Then
                ContenedorAplicacion.IsEnabled = False
                Await Task.Run(Sub() Lista = ObtieneEntidades(bd, Background, RamosI, RamosE))
            Else
                If Not DXSplashScreen.IsActive Then DXSplashScreen.Show(Of SplashScreenJalberen)()
                DXSplashScreen.SetState("Buscando Entidades ...")
                Lista = ObtieneEntidades(bd, Background, RamosI, RamosE)
            End If

            ' A Nothing result from a failed check clears the grid.
            gcClientes.ItemsSource = Lista
            DataContext = Lista
        Catch ex As Exception
            If DXSplashScreen.IsActive Then DXSplashScreen.Close()
            DXMessageBox.Show(ex.Message, "Error")
        Finally
            ContenedorAplicacion.IsEnabled = True
            If DXSplashScreen.IsActive Then DXSplashScreen.Close()
        End Try

    End Sub

    ''' <summary>
    ''' Opens the entity form for the current row, found again by CIF.
    ''' </summary>
    Private Sub ApLineas_Enlazar(Celda As EditGridCellData, Defecto As Boolean) Handles Me.Enlazar
        Dim CIF = CType(gcClientes.CurrentItem, ve_entidades_venta_cruzada).CIF
        Dim idEntidad = bd.entidades.First(Function(x) x.CIF = CIF).idEntidad
        AbrirAp(New ucEntidad(idEntidad), "")
    End Sub

    Private Sub BtBuscar_Click(sender As Object, e As RoutedEventArgs)
        ' Searches from the button run in the foreground, so the branch check applies.
        ObtieneEntidadesAsync(bd, False)
    End Sub

    Private Sub ucEntidades_BotonNuevoPulsado() Handles Me.BotonNuevoPulsado
        ' Opens an empty entity form.
        AbrirAp(New ucEntidad(Nothing), "")
    End Sub

    ''' <summary>
    ''' Action 1 mails the merged template to the selected rows; action 2 queues SMS messages for
    ''' the current campaign.
    ''' </summary>
    Private Sub ucVentaCruzada_EjecutarAccion(sender As Object, e As DevExpress.Xpf.Bars.ItemClickEventArgs, idAccion As Integer) Handles Me.EjecutarAccion

        Try


            Select Case idAccion
                Case 1
                    ' Copied to a local for use inside the query.
                    Dim idp = idPlantillaElegida
                    Dim Plantilla = bd.plantillas.First(Function(x) x.idPlantilla = idp)

                    ' Keeps rows with a non-blank e-mail that passes EsEmailValido. The query is
                    ' deferred, so it is re-evaluated at each Count, First and loop.
                    Dim Seleccion = gcClientes.ElementosSeleccionados.Cast(Of ve_entidades_venta_cruzada).ToList _
                                    .Where(Function(x) Not x.Email Is Nothing AndAlso Not x.Email.Trim = "" AndAlso x.Email.Trim.EsEmailValido)

                    If Seleccion.Count = 0 Then
                        DXMessageBox.Show("Seleccione al menos un cliente con un email válido", "Atención")
                        Return
                    End If
                    Dim dialogo As dxwEnvioCorreo
                    ' A single recipient is shown as its address; several show the placeholder,
                    ' which is later replaced per client.
                    If Seleccion.Count = 1 Then
                        dialogo = New dxwEnvioCorreo(Seleccion.First.Email, "", "", "Publicidad SELTEFEN", "", Plantilla.Descripcion)
                    Else
                        dialogo = New dxwEnvioCorreo("** VARIOS **", "", "", "Publicidad SELTEFEN", "", Plantilla.Descripcion)
                    End If

                    If dialogo.ShowDialog Then

                        DXSplashScreen.Show(Of SplashScreenJalberen)()
                        DXSplashScreen.SetState("Generando correo, por favor espere ...")

                        ' Every mail in the batch goes out from the SEG.GENERALES account.
                        Dim CuentaCorreo = bd.cuentascorreo.First(Function(x) x.Codigo = "SEG.GENERALES")

                        Dim numero = 0
                        For Each Cliente In Seleccion
                            numero += 1
                            DXSplashScreen.SetState($"Generando correo {numero.ToString} de {Seleccion.Count.ToString}, por favor espere ...")
                            Dim LisEntidades = New List(Of ve_entidades_venta_cruzada)
                            LisEntidades.Add(Cliente)
                            ' Merges the template file with a one-row list, so each PDF carries
                            ' only this client's data.
                            Dim PDFeStream = bdGestionSeltefen.CombinacionCorrespondencia.Utilidades.FusionaPlantillaENPDF(Plantilla.ficheros.Fichero, LisEntidades, False)

                            Dim Destinatario = dialogo._Destinatarios

                            ' With the placeholder left untouched, each client receives the mail
                            ' at their own address. Any other value typed in the dialog is used
                            ' for every client.
                            If Destinatario.ToUpper = "** VARIOS **" Then Destinatario = Cliente.Email

                            ' Escape makes the dollar signs literal, so $CLIENTE$ in subject and
                            ' body is replaced case-insensitively by the client's name. Line
                            ' breaks in the body become HTML breaks.
                            Dim Asunto = System.Text.RegularExpressions.Regex.Replace(dialogo._Asunto, System.Text.RegularExpressions.Regex.Escape("$CLIENTE$"), Cliente.RazonSocial, System.Text.RegularExpressions.RegexOptions.IgnoreCase)
                            Dim CuerpoHTML = System.Text.RegularExpressions.Regex.Replace(dialogo._Cuerpo, System.Text.RegularExpressions.Regex.Escape("$CLIENTE$"), Cliente.RazonSocial, System.Text.RegularExpressions.RegexOptions.IgnoreCase).Replace(Chr(13) & Chr(10), "<br />")

                            ' Records the mail with the PDF named after the CIF, plus the entity
                            ' id and template tag that the search counts.
                            bdGestionSeltefen.correos.GeneraRegistroCorreoConAdjunto(bd, Asunto, CuerpoHTML, CuentaCorreo,
                                                                                        PDFeStream, Cliente.CIF & ".pdf", Asunto,
                                                                                        Destinatario, dialogo._CC, dialogo._BCC, False, "", Cliente.idEntidad,
                                                                                        "ENTIDADES_VENTACRUZADA_" & CodigoPlantilla)
                        Next
                        DXSplashScreen.Close()
                    End If
                Case 2
                    ' One row per mobile number, so two clients sharing a phone receive a single
                    ' message.
                    Dim Seleccion = gcClientes.ElementosSeleccionados.Cast(Of ve_entidades_venta_cruzada).ToList.GroupBy(Function(y) y.TelefonoMovilValido).Select(Function(x) x.First).ToList

                    If Seleccion.Count = 0 Then
                        DXMessageBox.Show("Seleccione al menos un cliente con un email válido", "Atención")
                        Return
                    End If


                    Dim Urldescarga = ""
                    ' Optionally attaches a PDF, stored as a TIPFIC.OTROS file, and appends a
                    ' download link to the message. Cancelling leaves the link empty.
                    Dim ofd As New Microsoft.Win32.OpenFileDialog()
                    ofd.CheckPathExists = True
                    ofd.Filter = "Ficheros pdf|*.pdf"

                    If ofd.ShowDialog Then
                        Dim f As New ficheros With {
                         .NombreFichero = IO.Path.GetFileName(ofd.FileName),
                         .Fichero = IO.File.ReadAllBytes(ofd.FileName),
                         .idTipo = bd.enumeraciones.First(Function(x) x.Codigo = "TIPFIC.OTROS").idEnumeracion,
                         .Descripcion = IO.Path.GetFileNameWithoutExtension(ofd.FileName),
                         .Fecha = Now()
                        }
                        bd.ficheros.AddObject(f)
                        bd.SaveChanges()
                        ' Built from f.idFicheroEnc after SaveChanges has stored the file.
                        Urldescarga = ". Url descarga: http://f.seltefen.es/?" & f.idFicheroEnc

                    End If


                    ' The dialog gets the recipient count and the link to include.
                    Dim dialogo = New dxwEnvioSMS(Seleccion.Count, Urldescarga)
                    If dialogo.ShowDialog Then

                        For Each x In Seleccion
                            ' Each message is tagged with the campaign and entity id, takes the
                            ' number as recipient and gets a creation time from AhoraMysql.
                            bd.mensajes.AddObject(New mensajes With {
                        .Aplicacion = _Campanna,
                        .idAplicacion = x.idEntidad,
                        .Cuenta = "ITSOFT",
                        .Destinatario = x.TelefonoMovilValido,
                        .FechaCreacion = AhoraMysql(bd),
                        .idUsuario = dsc.idUsuario,
                        .Mensaje = dialogo._Mensaje
                    })
                        Next
                        ' One save commits the whole batch.
                        bd.SaveChanges()
                    End If
            End Select


        Catch ex As Exception
            ' Closes any splash, logs the error and shows its message.
            If DXSplashScreen.IsActive Then DXSplashScreen.Close()
            ErrorNoControladoAp(Me, ex)
            DXMessageBox.Show(ex.Message, "Error")
        End Try


    End Sub

End Class
