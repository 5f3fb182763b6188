' Lets the user edit one agent record in a form: it creates the data context, loads or creates the
' agent, binds its related collections to grids, fills the lookup combos, checks fields as they
' are edited and again before saving, manages file attachments in the file grid and runs two
' export actions. The handlers share two pieces of state: the context in bd, assigned only in
' ObtieneBD, and the agent in ra, assigned only in EstableceDCPrincipal and also used as the
' DataContext. Every method that queries bd needs ObtieneBD to have run first, and every method
' that reads ra needs EstableceDCPrincipal to have run first.
Imports System.Windows
Imports System.Windows.Input
Imports bdGestionSeltefen
Imports DevExpress.Docs
Imports DevExpress.Xpf.Core
Imports tsl5.Extensiones
Imports tsWPF

Public Class ucAgente

    ''' <summary>
    ''' Context shared by every query, lookup dialog and deletion in this control, so entities
    ''' loaded or deleted here all belong to the same unit of work.
    ''' </summary>
    Dim bd As gestionseltefenEntities
    ''' <summary>
    ''' Nothing means the form edits a new agent; otherwise the agent with this id is loaded.
    ''' DespuesGuardar updates it after a save so a later reload reads the stored record instead of
    ''' creating a new one.
    ''' </summary>
    Friend _idAgente As Integer?


    ''' <summary>
    ''' Called without an id, the control opens in the new-agent state.
    ''' </summary>
    Public Sub New(Optional idAgente As Integer? = Nothing)
        InitializeComponent()
        _idAgente = idAgente
    End Sub
    ''' <summary>
    ''' Produces "Agentes.Nuevo" for a new record, otherwise "Agentes." plus the id read from the
    ''' DataContext; for example, agent 42 gives "Agentes.42". Outside the new state, the
    ''' DataContext must therefore already hold an agentes instance.
    ''' </summary>
    Public Overrides ReadOnly Property idRegistroAplicacionActual As String
        Get
            If Estado = Comun.EstadosAplicacion.Nuevo Then
                Return "Agentes.Nuevo"
            Else
                Return "Agentes." + DirectCast(DataContext, agentes).idAgente.ToString
            End If
        End Get
    End Property

    Public Overrides ReadOnly Property DescripcionRegistro As String
        Get
            Return "Agente"
        End Get
    End Property
    Public Overrides ReadOnly Property NombreTablaBase As String
        Get
            Return "agentes"
        End Get
    End Property

    ''' <summary>
    ''' Each ToList runs its query when this method is called, so rows added to those tables later
    ''' are not shown until it runs again. The companies are loaded into two separate lists, one for
    ''' each combo.
    ''' </summary>
    Public Overrides Sub EstableceDataContextSecundarios(Optional ByVal Background As Boolean = False)
        ' Only enumerations whose group is named "CARGOS" are offered as positions.
        cbCargo.ItemsSource = bd.enumeraciones.Where(Function(x) x.gruposenumeraciones.Grupo = "CARGOS").ToList
        cbCompaniaComisiones.ItemsSource = bd.companias.ToList
        cbRamo.ItemsSource = bd.ramos.ToList
        cbInspector.ItemsSource = bd.usuarios.ToList
        cbCompaniaIncentivo.ItemsSource = bd.companias.ToList
        cbSubOrganizacion.ItemsSource = bd.avant2__suborganizaciones.OrderBy(Function(x) x.codigo).ToList()
        ' The action list is built only while the container's combo is empty, so repeated calls
        ' keep the user's current selection. Its ids 1 and 2 are the cases handled in
        ' ucAgente_EjecutarAccion, and the first action starts selected.
        If ContenedorAplicacion.cbAcciones.ItemsSource Is Nothing Then
            Dim listaAcciones As New List(Of Accion)
            listaAcciones.Add(New Accion With {.idAccion = 1, .Descripcion = "GENERA EXCEL DE RECIBOS CARTERA ENTRE FECHAS (EFECTO)"})
            listaAcciones.Add(New Accion With {.idAccion = 2, .Descripcion = "GENERA CSV PÓLIZAS ENTRE FECHAS (EFECTO)"})
            ContenedorAplicacion.cbAcciones.ItemsSource = listaAcciones
            ContenedorAplicacion.beAcciones.EditValue = listaAcciones.First.idAccion
        End If

    End Sub

    Public Overrides Sub EstableceTitulo()
        ' Reads ra, so EstableceDCPrincipal must already have loaded or created the agent.
        docpanel.Caption = "Agente " + ra.Nombre
    End Sub

    Public Overrides Sub Cargado()

    End Sub

    ''' <summary>
    ''' The agent being edited, which is also the DataContext; the dialogs and handlers below write
    ''' straight into it.
    ''' </summary>
    Dim ra As agentes

    ''' <summary>
    ''' Creates a new agent when FuerzaNuevo is set or no id is known, with its IRPF,
    ''' general-conditions limit and four commission fields set to zero. Otherwise it loads the
    ''' agent, and First throws if no row has that id. Returns the resulting state, Nuevo or
    ''' Modificar.
    ''' </summary>
    Public Overrides Function EstableceDCPrincipal(Optional ByVal Background As Boolean = False, Optional FuerzaNuevo As Boolean = False, Optional Refrescar As Boolean = False) As Comun.EstadosAplicacion
        Dim ea As Comun.EstadosAplicacion
        If FuerzaNuevo OrElse Not _idAgente.HasValue Then
            ra = New agentes
            ra.IRPF = 0.0
            ra.LimiteCondicionesGenerales = 0
            ra.ComisionMayorLimiteCartera = 0
            ra.ComisionMayorLimiteEmision = 0
            ra.ComisionMenorIgualLimiteCartera = 0
            ra.ComisionMenorIgualLimiteEmision = 0
            ea = Comun.EstadosAplicacion.Nuevo
        Else
            ra = bd.agentes.First(Function(x) x.idAgente = _idAgente)
            ea = Comun.EstadosAplicacion.Modificar
        End If
        ' The grids are bound to the agent's navigation collections, so rows added or edited in
        ' them change the agent's related collections directly.
        gcExpediente.ItemsSource = ra.expedientesagentes
        ' A missing address id gets a fresh address object so the address editors have something
        ' to bind to.
        If Not ra.idDireccion.HasValue Then
            ra.direcciones = New direcciones
        End If
        gcPersonasDeContacto.ItemsSource = ra.personasdecontactoagentes
        gcComisiones.ItemsSource = ra.comisionesagentes
        gcIncentivos.ItemsSource = ra.incentivos
        gcSubAgentes.ItemsSource = ra.subagentes
        ' Also covers an agent that has an address id but whose address navigation property is
        ' Nothing.
        If ra.direcciones Is Nothing Then ra.direcciones = New direcciones
        ' Set once the address exists: the entities don't notify changes, so the address editors bind to it now.
        DataContext = ra
        Return ea
    End Function


    ''' <summary>
    ''' Does nothing unless the container's save button is enabled. On acceptance it copies the new
    ''' municipality and postal code into the agent's temporary fields. ShowDialog returns a
    ''' nullable Boolean, and a Nothing result counts as not accepted.
    ''' </summary>
    Private Sub BtAñadirCodigoPostal_Click(sender As Object, e As RoutedEventArgs)
        If Not ContenedorAplicacion.btGuardar.IsEnabled Then Exit Sub
        Dim DialogoNuevoMunicipio As New dxwAgregarNuevoMunicipio("")
        Dim res = DialogoNuevoMunicipio.ShowDialog
        If res Then
            ra.CodigoPoblacionTmp = DialogoNuevoMunicipio._CodigoMunicipio
            ra.CodigoPostalTmp = DialogoNuevoMunicipio._CodigoPostal
        End If
    End Sub

    Private Sub BeCodigoPostal_DefaultButtonClick(sender As Object, e As RoutedEventArgs)
        ' The municipality picker receives the shared context, and its chosen codes replace both
        ' temporary fields only when the dialog is accepted.
        Dim DialogoMunicipios As New dxwMunicipios(bd, "")
        Dim res = DialogoMunicipios.ShowDialog
        If res Then
            ra.CodigoPoblacionTmp = DialogoMunicipios.CodigoMunicipio
            ra.CodigoPostalTmp = DialogoMunicipios.CodigoPostal
        End If
    End Sub

    Private Sub BtCancelarCodigoPostal_Click(sender As Object, e As RoutedEventArgs)
        ' Clears only the postal code; CodigoPoblacionTmp keeps its value.
        ra.CodigoPostalTmp = ""
    End Sub

    Public Overrides Function ObtieneBD() As Object
        ' Each call builds a new context and replaces bd, so entities loaded through an earlier
        ' context no longer belong to it.
        bd = gestionseltefenEntities.NuevoContexto(False, False, True, Nothing, True, Nothing)
        Return bd
    End Function

    Public Overrides Function ObtienePermisos() As tsWPF.Permisos
        ' Permissions are looked up under the key "AP.AGENTES" for the current user.
        Return Utilidades.ObtienePermisos(bd, "AP.AGENTES", Utilidades.dsc.idUsuario)
    End Function

    Private Sub ucAgente_EstadoCambiado(EstadoAnterior As Comun.EstadosAplicacion, EstadoNuevo As Comun.EstadosAplicacion) Handles Me.EstadoCambiado
        Select Case EstadoNuevo

            Case Comun.EstadosAplicacion.Modificar

        End Select
    End Sub

    ''' <summary>
    ''' The field's metadata is read late-bound from sender.parent, and validation runs only when
    ''' that metadata is present. Each failing check throws, and the single catch marks the value
    ''' invalid, attaches the message and shows it. Fields not listed in the Select pass unchecked.
    ''' </summary>
    Private Sub ucAgente_ValidarControl(sender As Object, e As DevExpress.Xpf.Editors.ValidationEventArgs, ByRef ErrorValidacion As tsWPF.ErrorValidacion, ByRef ValorOriginalCambiado As Object) Handles Me.ValidarControl
        Dim propiedadTS As PropiedadesTS = sender.parent.propiedadests
        Try
            If Not propiedadTS Is Nothing Then
                Dim valAgente As agentes = DataContext
                Select Case propiedadTS.NombreCampo.ToLower
                    Case "cif"
                        ' A Nothing value passes, but an empty string still goes through the
                        ' identity-document check.
                        If e.Value IsNot Nothing Then
                            Dim vd As New tsl5.ValidarDocumentoIdentidad(CStr(e.Value))
                            If Not vd.EsCorrecto Then
                                Throw New Exception("El NIF/NIE/CIF del agente es incorrecto")
                            End If
                        End If
                    Case "codigopostaltmp"
                        ' Runs only for a non-empty value that differs from the current temporary
                        ' code, so validating an unchanged code does not reopen dialogs. For
                        ' example, "28001" has 5 characters, so "28" must exist as a province
                        ' code.
                        If e.Value IsNot Nothing AndAlso e.Value.ToString <> "" AndAlso e.Value.ToString <> valAgente.CodigoPostalTmp Then
                            Dim cpIntroducido As String = e.Value.ToString
                            If cpIntroducido.Length <> 5 Then
                                Throw New PKICOAS.TSException("El código postal no es correcto", "ERROR_SIMPLE.CODIGOPOSTAL_CONTRARIO_INCORRECTO", Nothing)
                            End If
                            Dim codigoProvincia As String = cpIntroducido.Substring(0, 2)
                            If Not bd.provincias.Any(Function(x) x.CodigoProvincia = codigoProvincia) Then
                                Throw New Exception("El código postal no es correcto")
                            End If
                            ' The number of rows for this code decides the path. With 0 rows the
                            ' user is offered to add the code, and the row is read again after
                            ' acceptance. With 1 row its municipality is taken. With more rows the
                            ' user picks a municipality, and cancelling either dialog rejects the
                            ' value.
                            Select Case bd.codigospostales.Where(Function(x) x.CodigoPostal = cpIntroducido).Count
                                Case 0
                                    Dim NuevoCodigoPostal As New dxwAgregarNuevoCodigoPostal(cpIntroducido)
                                    Dim res = NuevoCodigoPostal.ShowDialog
                                    If res Then
                                        Dim cpOk = bd.codigospostales.First(Function(x) x.CodigoPostal = cpIntroducido)
                                        valAgente.CodigoPoblacionTmp = cpOk.CodigoMunicipio

                                    Else
                                        Throw New PKICOAS.TSException("El código postal no es correcto", "ERROR_SIMPLE.CODIGOPOSTAL_CONTRARIO_INCORRECTO", Nothing)

                                    End If
                                Case 1
                                    Dim cpOk = bd.codigospostales.First(Function(x) x.CodigoPostal = cpIntroducido)
                                    valAgente.CodigoPoblacionTmp = cpOk.CodigoMunicipio
                                Case Else
                                    Dim DM As New dxwMunicipios(bd, cpIntroducido)
                                    Dim res = DM.ShowDialog
                                    If res Then
                                        valAgente.CodigoPoblacionTmp = DM.CodigoMunicipio
                                    Else
                                        Throw New PKICOAS.TSException("El código postal no es correcto", "ERROR_SIMPLE.CODIGOPOSTAL_CONTRARIO_INCORRECTO", Nothing)

                                    End If
                            End Select
                        End If
                    Case "telefono1", "telefono2"
                        ' Empty phone, email and IBAN values are accepted; only non-empty values
                        ' are checked.
                        If e.Value IsNot Nothing AndAlso e.Value.ToString <> "" Then
                            If Not e.Value.ToString.EsNumeroTelefonoEspañolValido Then
                                Throw New Exception("El teléfono es incorrecto")
                            End If
                        End If
                    Case "email"
                        If e.Value IsNot Nothing AndAlso e.Value.ToString <> "" Then
                            If Not e.Value.ToString.EsEmailValido Then
                                Throw New Exception("El email es incorrecto")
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
            e.IsValid = False
            e.ErrorContent = ex.Message
            DXMessageBox.Show(ex.Message, "Error")
        End Try

    End Sub

    Private Sub ucAgente_DespuesGuardar(sender As Object, e As DevExpress.Xpf.Bars.ItemClickEventArgs, OpcionGuardado As Integer) Handles Me.DespuesGuardar
        ' Stores the id of the saved agent so later reloads fetch this record instead of creating
        ' a new agent.
        Dim agt As agentes = DataContext
        _idAgente = agt.idAgente
    End Sub
    Private Sub ucAgente_EjecutarAccion(sender As Object, e As DevExpress.Xpf.Bars.ItemClickEventArgs, idAccion As Integer) Handles Me.EjecutarAccion
        ' Both exports use the id of the agent currently in ra; any other action id does nothing.
        Select Case idAccion
            Case 1
                GeneraExcelCarteraAgenteEF(ra.idAgente)
            Case 2
                GeneraExcelPolizasPorIdAgente(ra.idAgente)
        End Select
    End Sub


    ''' <summary>
    ''' Collects errors into a hashtable, and any error sets Cancelar and returns the messages
    ''' instead of saving.
    ''' </summary>
    Private Sub ucAgente_AntesGuardar(sender As Object, e As DevExpress.Xpf.Bars.ItemClickEventArgs, ByRef Cancelar As Boolean, ByRef MensajesError As Hashtable, EliminacionManual As Integer) Handles Me.AntesGuardar
        Try
            Dim hserror As New Hashtable
            ' And and Or do not short-circuit, so the subagent scan always runs. For example, an
            ' agent without a suborganisation whose subagent has the avant2 code "X1" fails this
            ' check.
            If Not ra.idSuborganizacion.HasValue And (
                    tsl5.Extensiones.StringExtensions.NothingAVacio(ra.codigoUsuarioAvant2) <> "" Or
                    ra.subagentes.Any(Function(x) tsl5.Extensiones.StringExtensions.NothingAVacio(x.codigoUsuarioAvant2) <> "")) Then
                hserror.Add("Almacenar-SUBORGAvant", "La suborganización es obligatoria si el agente o alguno de sus subagentes tienen código de usuario en avant2")
            End If

            ' The tax ID is checked again on save, in addition to the field validation above.
            Dim vd As New tsl5.ValidarDocumentoIdentidad(ra.CIF)
            If Not vd.EsCorrecto Then
                hserror.Add("almacenar-2", "El NIF/NIE/CIF del agente es incorrecto")
            End If

            If hserror.Count > 0 Then
                MensajesError = hserror
                Cancelar = True

            Else
                ' On success, every subagent that has an avant2 user code inherits the agent's
                ' suborganisation.
                For Each sa In ra.subagentes.Where(Function(x) tsl5.Extensiones.StringExtensions.NothingAVacio(x.codigoUsuarioAvant2) <> "")
                    sa.idSuborganizacion = ra.idSuborganizacion
                Next

            End If
            ' The splash is shown even after a cancellation; the Finally block closes it when
            ' Cancelar is set, so it stays open past this handler only for a save that goes ahead.
            DevExpress.Xpf.Core.DXSplashScreen.Show(Of tsWPF.SplashScreenJalberen)()
            DevExpress.Xpf.Core.DXSplashScreen.SetState("Guardando cambios, por favor espere ...")
        Catch ex As Exception
            ' MensajesError may arrive as Nothing, so it is created before the message is added.
            If MensajesError Is Nothing Then MensajesError = New Hashtable
            MensajesError.Add("Almacenar-Varios", ex.Message)
            Cancelar = True
        Finally
            If DevExpress.Xpf.Core.DXSplashScreen.IsActive And Cancelar Then
                DevExpress.Xpf.Core.DXSplashScreen.Close()
            End If
        End Try
    End Sub


    ''' <summary>
    ''' Attaches a file to the current file row, adding a new row when none is current. The file's
    ''' bytes, name, date, type and a description taken from the row go into a ficheros entity,
    ''' which is reused when the row already has one. The row is then stamped with the current date
    ''' and user before the grid is refreshed.
    ''' </summary>
    Private Sub Examinar(sender As Object, e As RoutedEventArgs) Handles btFichero.DefaultButtonClick
        Try
            If gcExpediente.CurrentItem Is Nothing Then tvExpediente.AddNewRow()
            Dim expedienteagente As expedientesagentes = gcExpediente.CurrentItem
            Dim ofd As New Microsoft.Win32.OpenFileDialog
            Dim rs = ofd.ShowDialog
            If rs Then
                Dim fi As New System.IO.FileInfo(ofd.FileName)
                ' The limit is 52,428,800 bytes, and a file of exactly that size is accepted.
                If fi.Length > (50 * 1024 * 1024) Then
                    DXMessageBox.Show("El fichero no puede ser mayor de 50 Mb", "Atención")
                Else
                    Dim Contenido As Byte() = System.IO.File.ReadAllBytes(ofd.FileName)
                    ' The file type comes from the enumeration with code "TIPFIC.EXPAGE", and
                    ' First throws if it is missing; the catch below shows that error.
                    Dim idTipo As Integer = bd.enumeraciones.First(Function(x) x.Codigo = "TIPFIC.EXPAGE").idEnumeracion
                    If expedienteagente.ficheros Is Nothing Then
                        Dim FT As New ficheros
                        expedienteagente.ficheros = FT
                    End If
                    expedienteagente.ficheros.NombreFichero = IO.Path.GetFileName(ofd.FileName)
                    expedienteagente.ficheros.Fichero = Contenido
                    expedienteagente.ficheros.Fecha = Now
                    expedienteagente.ficheros.Descripcion = expedienteagente.Descripcion.Acortar(80)
                    expedienteagente.ficheros.idTipo = idTipo
                    expedienteagente.Fecha = Now
                    Dim usr = bd.usuarios.First(Function(x) x.idUsuario = Utilidades.dsc.idUsuario)

                    ' Both the user id and the navigation property are set so the grid can show
                    ' the user without a reload.
                    expedienteagente.idUsuario = Utilidades.dsc.idUsuario
                    expedienteagente.usuarios = usr
                    tvExpediente.MoveNextCell()
                    gcExpediente.RefreshRow(tvExpediente.FocusedRowHandle)
                End If
            End If
        Catch ex As Exception
            DXMessageBox.Show(ex.Message, "Error")
        End Try
    End Sub

    Private Sub TvExpediente_PreviewKeyDown(sender As Object, e As KeyEventArgs)
        If e.Key = Key.F6 Then
            ' F6 opens the same file picker, but only while the file-name column is focused.
            If gcExpediente.CurrentColumn.FieldName.ToLower = "ficheros.nombrefichero" Then
                Examinar(Nothing, Nothing)
            End If
        End If
    End Sub

    Private Sub tvExpediente_InitNewRow(sender As Object, e As DevExpress.Xpf.Grid.InitNewRowEventArgs) Handles tvExpediente.InitNewRow
        ' New file rows start dated today.
        gcExpediente.SetCellValue(e.RowHandle, "Fecha", Date.Today)
    End Sub

    Private Sub VerDocumento(sender As Object, e As RoutedEventArgs)
        Try
            Dim ex As expedientesagentes = gcExpediente.CurrentItem
            ' A document opens only when the row has both a file name and its content.
            If ex IsNot Nothing AndAlso ex.ficheros IsNot Nothing AndAlso ex.ficheros.NombreFichero IsNot Nothing AndAlso ex.ficheros.Fichero IsNot Nothing Then
                Dim NombreFichero As String
                ' The stored bytes are written to a file under a temporary directory and opened
                ' with the program associated with its extension. A failure is shown to the user.
                NombreFichero = tsl5.Utilidades.ObtieneDirectorioAleatorio("gestionseltefen") + "\" + ex.ficheros.NombreFichero
                tsl5.Utilidades.ByteArrayAFichero(ex.ficheros.Fichero, NombreFichero, True)
                System.Diagnostics.Process.Start(NombreFichero)
            End If
        Catch ex As Exception
            DXMessageBox.Show(ex.Message, "Atención")
        End Try

    End Sub

    ''' <summary>
    ''' After a yes answer, the file entity is marked for deletion in the context and detached from
    ''' the row. The row itself stays, and the deletion takes effect when the context saves.
    ''' </summary>
    Private Sub CancelarDocumento(sender As Object, e As RoutedEventArgs)

        Try
            If gcExpediente.CurrentItem IsNot Nothing Then
                Dim Exp As expedientesagentes = gcExpediente.CurrentItem
                If Exp IsNot Nothing Then
                    Dim resp As MessageBoxResult = DXMessageBox.Show("¿Desea Eliminar el Documento del Agente Asociado?", "Atención", System.Windows.MessageBoxButton.YesNo)
                    If resp = Windows.MessageBoxResult.Yes Then
                        bd.ficheros.DeleteObject(Exp.ficheros)
                        Exp.ficheros = Nothing
                        gcExpediente.View.CommitEditing()
                        gcExpediente.RefreshRow(gcExpediente.View.FocusedRowHandle)
                    End If
                End If
            End If
        Catch ex As Exception
            DXMessageBox.Show(ex.Message, "Error")
        End Try
    End Sub

    Private Sub tvComisiones_InitNewRow(sender As Object, e As DevExpress.Xpf.Grid.InitNewRowEventArgs) Handles tvComisiones.InitNewRow
        ' New commission rows start with a zero limit and zero for all four commission
        ' percentages.
        gcComisiones.SetCellValue(e.RowHandle, "Limite", 0)
        gcComisiones.SetCellValue(e.RowHandle, "ComisionMenorIgualLimiteEmision", 0)
        gcComisiones.SetCellValue(e.RowHandle, "ComisionMenorIgualLimiteCartera", 0)
        gcComisiones.SetCellValue(e.RowHandle, "ComisionMayorLimiteEmision", 0)
        gcComisiones.SetCellValue(e.RowHandle, "ComisionMayorLimiteCartera", 0)
    End Sub

End Class
