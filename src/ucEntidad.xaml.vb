' Shows, creates and edits one entity record (entidades), or a saved snapshot of it read back from
' the logs table. Overrides of tsUserControl supply the working state: ObtieneBD creates the
' shared context bd, EstableceDCPrincipal loads or creates ra and binds it along with grids of
' policies, receipts, mails, history, relations, contacts and addresses, and
' EstableceDataContextSecundarios fills the lookup lists. Handlers of base-class events validate
' fields, check before saving and deleting, and after a save can copy contact, address, IBAN and
' payment data onto the entity's active policies. Link cells in the grids open the related records
' in other controls.
Imports DevExpress.Xpf.Bars
Imports DevExpress.Xpf.Core
Imports DevExpress.Xpf.Editors
Imports DevExpress.Xpf.Grid
Imports DevExpress.Xpf.LayoutControl
Imports PKICOAS
Imports System.Data.Entity
Imports System.IO
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Media.Animation
Imports bdGestionSeltefen
Imports tsl5
Imports tsl5.Extensiones
Imports tsWPF.Comun
Imports tsWPF

Public Class ucEntidad
    Inherits tsUserControl
    ''' <summary>
    ''' Principal address of ra, set by EstableceDCPrincipal, which creates a new one and attaches
    ''' it to ra.direcciones when ra has none.
    ''' </summary>
    Private DirPrincipal As direcciones
    ''' <summary>
    ''' Set only in ObtieneBD; every query and save in this control goes through it, so ObtieneBD
    ''' must have run before the other members use it.
    ''' </summary>
    Private bd As bdGestionSeltefen.gestionseltefenEntities
    ''' <summary>
    ''' El identificador de la entidad a Editar
    ''' </summary>
    Friend _idEntidad As Integer?
#Region "Parámetros del control de búsqueda"
    ''' <summary>
    ''' El identificador del log que visualiza este control
    ''' </summary>
    Friend idLog As Integer?
#End Region
    ''' <summary>
    ''' Entity on screen, whether loaded from bd, newly created or deserialized from a log entry; it
    ''' is also the DataContext, so handlers that change ra change the bound record.
    ''' </summary>
    Private ra As entidades
    ''' <summary>
    ''' Set in AntesGuardar when bd holds modified entries before the save; ap_DespuesGuardar reads
    ''' it to decide whether to offer copying data to active policies.
    ''' </summary>
    Private ActualizarDatos As Boolean
    ''' <summary>
    ''' Alert text block, captured on its first Loaded event; EstableceAlerta does nothing while it
    ''' is Nothing.
    ''' </summary>
    Private tbAlerta As TextBlock

    ''' <summary>
    ''' When the postal code of an address row changes, looks up its municipality; when the
    ''' municipality changes, brings the postal code into line with it.
    ''' </summary>
    Private Sub tvOtrasDirecciones_CellValueChanged(sender As Object, e As CellValueChangedEventArgs)
        Dim direccion As direcciones = e.Row
        Select Case e.Column.FieldName.ToLower
            Case "codigopostal"
                Dim cp As String = If(e.Value Is Nothing, "", e.Value.ToString)
                Dim lstMunicipios As IQueryable(Of municipios) = From c In bd.codigospostales Where c.CodigoPostal = cp Select c.municipios
                ' A code with no match falls back to its province-wide code: the first two
                ' characters plus "000", so "28013" becomes "28000". A code of two characters or
                ' fewer is queried again unchanged.
                If lstMunicipios.Count = 0 Then
                    If cp.Length > 2 Then cp = cp.Substring(0, 2) & "000"
                    lstMunicipios = From c In bd.codigospostales Where c.CodigoPostal = cp Select c.municipios
                End If
                ' With no match either way the row keeps its current municipality; otherwise the
                ' first match sets both the code and the navigation property.
                If lstMunicipios.Count > 0 Then
                    direccion.CodigoMunicipio = lstMunicipios.First.CodigoMunicipio
                    direccion.municipios = lstMunicipios.First
                End If
            Case "codigomunicipio"
                Dim CodMunicipio As String = TryCast(e.Value, String)
                If CodMunicipio <> "" Then
                    ' Requires the code to exist in municipios, since First throws otherwise.
                    Dim municipio As municipios = (From x In bd.municipios Where x.CodigoMunicipio = CodMunicipio).First
                    ' If the current postal code does not belong to the chosen municipality and
                    ' that municipality has at least one postal code, the first of them replaces
                    ' it.
                    If direccion.CodigoPostal <> "" AndAlso Not (From x In bd.codigospostales Where x.CodigoPostal = direccion.CodigoPostal And x.CodigoMunicipio = CodMunicipio).Any AndAlso (From x In bd.codigospostales Where x.CodigoMunicipio = CodMunicipio).Any Then
                        direccion.CodigoPostal = (From x In bd.codigospostales Where x.CodigoMunicipio = CodMunicipio).First.CodigoPostal
                    ElseIf direccion.CodigoMunicipio = "" AndAlso (From x In bd.codigospostales Where x.CodigoPostal = direccion.CodigoPostal).First.CodigoMunicipio <> CodMunicipio Then
                        ' Reached when the row has no municipality code yet and the first row for
                        ' its postal code names another municipality; the same replacement is
                        ' made.
                        direccion.CodigoPostal = (From x In bd.codigospostales Where x.CodigoMunicipio = CodMunicipio).First.CodigoPostal
                    End If
                End If
        End Select
    End Sub

    ''' <summary>
    ''' Adds the context-menu items for setting the principal address and resending a mail, creating
    ''' the menus when none exist, caps editor lengths and sets the search control type.
    ''' </summary>
    Public Overrides Sub Cargado()
        Dim mi As New MenuItem
        mi.Header = "Establecer Dirección Principal"
        AddHandler mi.Click, AddressOf EstablecerDireccionPrincipal
        If gcOtrasDirecciones.ContextMenu Is Nothing Then
            gcOtrasDirecciones.ContextMenu = New ContextMenu
        End If
        gcOtrasDirecciones.ContextMenu.Items.Add(mi)
        teDomicilioTomador.MaxLength = 200
        beCodigoPostal.MaxLength = 10
        tbProvinciaTomador.MaxLength = 80
        tbPoblacionTomador.MaxLength = 80
        Tipo_ucControlBusqueda = GetType(ucEntidades)
        Dim mi2 As New MenuItem
        mi2.Header = "Reenviar Correo"
        AddHandler mi2.Click, AddressOf ReenviarMensaje
        If gcCorreos.ContextMenu Is Nothing Then
            gcCorreos.ContextMenu = New ContextMenu
        End If
        gcCorreos.ContextMenu.Items.Add(mi2)

    End Sub

    ''' <summary>
    ''' Queues a copy of the selected mail with the same recipient, sender, account, reply-to,
    ''' subject and body, no send date, creation time now and idAplicacion set to this entity.
    ''' Nothing happens without a selection or when the user answers No.
    ''' </summary>
    Private Sub ReenviarMensaje(sender As Object, e As RoutedEventArgs)
        Dim cr As correos = gcCorreos.CurrentItem
        If Not cr Is Nothing Then
            Dim nuevomensaje As New correos
            With nuevomensaje
                .Destinatario = cr.Destinatario
                .Remitente = cr.Remitente
                .idcuenta = cr.idcuenta
                .DireccionRespuesta = cr.DireccionRespuesta
                .Asunto = cr.Asunto
                .FechaEnvio = Nothing
                .FechaCreacion = Now
                .Cuerpo = cr.Cuerpo
                .idAplicacion = ra.idEntidad
            End With
            If DXMessageBox.Show("¿Está seguro de querer reenviar este correo a " & nuevomensaje.Destinatario & "?", "Atención", MessageBoxButton.YesNo) = MessageBoxResult.Yes Then
                ' The copy is saved at once, apart from the entity's own save, and the control is
                ' refreshed so the mail grid shows it.
                bd.correos.AddObject(nuevomensaje)
                bd.SaveChanges()
                RefrescaUC(False, False)
            End If

        End If
    End Sub

    Private Sub EstablecerDireccionPrincipal(sender As Object, e As RoutedEventArgs)

        Dim dir As direcciones = gcOtrasDirecciones.CurrentItem
        ' Goes on only when this first Guardar call returns False; the second call saves the
        ' changed idDireccionPrincipal, then the control refreshes.
        If Not Guardar(Nothing, Nothing, True, True, 0) Then
            ra.idDireccionPrincipal = dir.idDireccion
            Guardar(Nothing, Nothing, False, False, 0)
            RefrescaUC(False, False)
        End If
    End Sub

    ''' <summary>
    ''' Loads ra, binds everything that depends on it and returns the state the control should
    ''' enter.
    ''' </summary>
    Public Overrides Function EstableceDCPrincipal(Optional Background As Boolean = False, Optional FuerzaNuevo As Boolean = False, Optional Refrescar As Boolean = False) As EstadosAplicacion
        Dim EstadoResultante As EstadosAplicacion
        ' Log mode: ra is rebuilt from the XML snapshot stored in the log, and a linked
        ' DIRECCIONES log, if any, supplies its address; the state is SoloVisualizar.
        If idLog.HasValue Then
            Try
                Dim lg As logs = (From x In bd.logs Where x.idLog = Me.idLog).First
                ra = tsl5.Utilidades.deserializar(lg.LogXML, GetType(entidades))
                If (From x In bd.logs Where x.idRelacionado = lg.idLog And x.Tabla = "DIRECCIONES").Any Then
                    Dim lgDireccion As logs = (From x In bd.logs Where x.idRelacionado = lg.idLog And x.Tabla = "DIRECCIONES").First
                    Dim d As Object = tsl5.Utilidades.deserializar(lgDireccion.LogXML, GetType(direcciones))
                    ra.direcciones1 = d
                End If
                ' History grid: logs of table ENTIDADES whose id is this entity.
                gcLogs.ItemsSource = (From x In bd.logs Where x.id = ra.idEntidad And x.Tabla = "ENTIDADES").ToList
                EstadoResultante = EstadosAplicacion.SoloVisualizar
                Me.DataContext = ra
            Catch ex As Exception
                ' Any failure in log mode is reported with a message naming the idLog.
                Throw New Exception("No ha sido posible mostrar el registro del cambio (idlog=" & idLog.ToString() & ")")
            End Try
        Else
            ' A new entity is made when forced or when no id was given; _idEntidad is cleared and
            ' stays empty until ap_DespuesGuardar stores the saved id.
            If FuerzaNuevo OrElse Not _idEntidad.HasValue Then
                ra = New entidades
                _idEntidad = Nothing
                ra.EsClienteSG = True
                ' Its address is its principal address, there for the editors to bind.
                ra.direcciones1 = New direcciones
                EstadoResultante = EstadosAplicacion.Nuevo
            Else
                ' Existing entity; First throws when the id is not found.
                ra = (From x In bd.entidades Where x.idEntidad = _idEntidad).First
                EstadoResultante = EstadosAplicacion.SoloVisualizar
                gcLogs.ItemsSource = (From x In bd.logs Where x.id = ra.idEntidad And x.Tabla = "ENTIDADES").ToList
            End If
            Me.DataContext = ra
        End If
        ' Related grids are keyed by contact data, not by id: mails by ra.Email as recipient,
        ' general policies and receipts by CIF as policyholder, agrarian policies by CIF as
        ' insured, newest first. Only the mail query is bound without ToList.
        gcCorreos.ItemsSource = (From x In bd.correos Where x.Destinatario = ra.Email)
        gcPolizassg.ItemsSource = (From x In bd.vf_polizasextendidas Where x.CIFTomador = ra.CIF Order By x.FechaEfecto Descending).ToList
        gcRecibos.ItemsSource = (From x In bd.vf_recibosextendidos Where x.CIFTomador = ra.CIF Order By x.FechaEfecto Descending).ToList
        gcPolizasAgrarios.ItemsSource = (From x In bd.vf_polagrextendidas Where x.CIFAsegurado = ra.CIF Order By x.fechaPoliza Descending).ToList
        gcEntidadesRelacionadas.ItemsSource = ra.RelacionesEntreEntidades
        gcPersonasDeContacto.ItemsSource = ra.personasdecontactoentidades
        ' Guarantees a principal address: when ra has none, an empty one is attached to
        ' ra.direcciones, so bd tracks it with the entity.
        If ra.DireccionPrincipal Is Nothing Then
            DirPrincipal = New direcciones
            ra.direcciones.Add(DirPrincipal)
        Else
            DirPrincipal = ra.DireccionPrincipal
        End If
        gcOtrasDirecciones.ItemsSource = ra.direcciones
        Return EstadoResultante
    End Function

    ''' <summary>
    ''' Creates the context and keeps it in bd for every other member.
    ''' </summary>
    Public Overrides Function ObtieneBD() As Object
        bd = bdGestionSeltefen.gestionseltefenEntities.NuevoContexto(True, False, True, Nothing, True, Me)
        Return bd
    End Function

    Public Overrides ReadOnly Property NombreTablaBase As String
        Get
            Return "entidades"
        End Get
    End Property

    ''' <summary>
    ''' Key of the open record, for example "Entidad.42" for entity 42, "Entidad.Nuevo" while new,
    ''' or "Entidad. R.C.:7" for log 7.
    ''' </summary>
    Public Overrides ReadOnly Property idRegistroAplicacionActual As String
        Get
            If idLog.HasValue Then
                Return "Entidad. R.C.:" & idLog.ToString
            Else
                If Estado = EstadosAplicacion.Nuevo Then
                    Return "Entidad.Nuevo"
                Else
                    Return "Entidad." & CType(Me.DataContext, entidades).idEntidad.ToString
                End If
            End If
        End Get
    End Property

    Public Overrides ReadOnly Property DescripcionRegistro As String
        Get
            Return "Entidad"
        End Get
    End Property

    ''' <summary>
    ''' idEntidad Nothing opens an empty new entity; a value opens that record.
    ''' </summary>
    Public Sub New(Optional idEntidad As Integer? = Nothing)
        InitializeComponent()
        Me._idEntidad = idEntidad
    End Sub

    ''' <summary>
    ''' Fills the lookup combos from enumeraciones by group code (TIPP, SEXO, CARGOS) and, once per
    ''' container, the action list.
    ''' </summary>
    Public Overrides Sub EstableceDataContextSecundarios(Optional Background As Boolean = False)
        Try
            Dim e As entidades = Me.DataContext
            ' Built only while the container's combo is still empty; ids 1 and 2 are the ones
            ' handled in ucEntidad_EjecutarAccion, and the first is preselected.
            If ContenedorAplicacion.cbAcciones.ItemsSource Is Nothing Then
                Dim ListaAcciones As New List(Of Accion)
                ListaAcciones.Add(New Accion() With {
                                  .idAccion = 1,
                                  .Descripcion = "CARTILLA DE SEGUROS"
                                })
                ListaAcciones.Add(New Accion() With {
                                  .idAccion = 2,
                                  .Descripcion = "AÑADIR ENTIDAD RELACIONADA"
                                })
                ContenedorAplicacion.cbAcciones.ItemsSource = ListaAcciones
                ContenedorAplicacion.beAcciones.EditValue = ListaAcciones.First.idAccion
            End If
            cbTipoPago.ItemsSource = (From x In bd.enumeraciones Where x.gruposenumeraciones.Grupo = "TIPP").ToList
            cbSexo.ItemsSource = (From x In bd.enumeraciones Where x.gruposenumeraciones.Grupo = "SEXO").ToList
            Dim TiposDirecciones As List(Of enumeraciones) = (From x In bd.enumeraciones Where x.gruposenumeraciones.Grupo = "TIPDIR").ToList
            cbCargo.ItemsSource = (From x In bd.enumeraciones Where x.gruposenumeraciones.Grupo = "CARGOS").ToList
        Catch ex As Exception
            ' Rethrown with the same message, the original kept as the inner exception.
            Throw New Exception(ex.Message, ex)
        End Try
    End Sub

    ''' <summary>
    ''' Titles the host: a dxwGenerica window when there is no docking panel, otherwise the panel
    ''' caption and a tag such as "Entidad.42" or "Entidad.Nueva".
    ''' </summary>
    Public Overrides Sub EstableceTitulo()
        If docpanel Is Nothing Then
            Dim ap = DirectCast(Window.GetWindow(Me), dxwGenerica)
            ap.Title = "Agregar nueva entidad"
        Else

            If idLog.HasValue Then
                Dim e As entidades = DataContext
                docpanel.Caption = "R.C. Entidad " & e.RazonSocial
            Else
                If Estado = EstadosAplicacion.SoloVisualizar Then
                    Dim e As entidades = DataContext
                    docpanel.Caption = "Entidad " & e.RazonSocial
                    docpanel.Tag = "Entidad." & e.idEntidad
                Else
                    docpanel.Caption = "Entidad Nueva"
                    docpanel.Tag = "Entidad.Nueva"
                End If
            End If
        End If
    End Sub
    ''' <summary>
    ''' Reads the AP.ENTIDADES permissions of the current user.
    ''' </summary>
    Public Overrides Function ObtienePermisos() As tsWPF.Permisos
        ObtienePermisos = bdGestionSeltefen.Utilidades.ObtienePermisos(bd, "AP.ENTIDADES", bdGestionSeltefen.Utilidades.dsc.idUsuario)
        ' Creating entities stays allowed only when the context id is, ignoring case, "sabado",
        ' "desarrollo" or "producción"; in any other case Nuevos becomes False.
        ObtienePermisos.Nuevos = (gestionseltefenEntities.bdga.id.ToLower = "sabado" Or gestionseltefenEntities.bdga.id.ToLower = "desarrollo" Or gestionseltefenEntities.bdga.id.ToLower = "producción") And ObtienePermisos.Nuevos
    End Function
    ''' <summary>
    ''' Validates an editor value by the field name in its PropiedadesTS. Any exception thrown below
    ''' becomes a critical ErrorValidacion keyed "validando-" plus that name and marks the value
    ''' invalid; ValorOriginalCambiado reports a value the code replaced.
    ''' </summary>
    Private Sub ap_ValidarControl(sender As Object, e As ValidationEventArgs, ByRef ev As tsWPF.ErrorValidacion, ByRef ValorOriginalCambiado As Object) Handles Me.ValidarControl
        Dim p As PropiedadesTS = sender.parent.propiedadests
        Try
            If Not p Is Nothing Then
                ' The earlier error for this field is cleared first, so a value that now passes
                ' removes it.
                ErroresValidacion.EliminaError("validando-" & p.NombreCampo)
                Select Case p.NombreCampo.ToLower
                    Case "email"
                        If Not e.Value Is Nothing AndAlso e.Value.ToString <> "" Then
                            If Not e.Value.ToString.EsEmailValido Then
                                Throw New Exception("El email es incorrecto")
                            End If
                        End If
                    ' Exactly eight characters, all digits; an empty string fails the length
                    ' check.
                    Case "cuentacontable"
                        If Not e.Value Is Nothing Then
                            Dim cc As String = e.Value.ToString
                            If cc.Length <> 8 Then
                                Throw New Exception("Nº Cuenta Contable Incorrecta")
                            End If
                            For i As Integer = 0 To cc.Length - 1
                                If "0123456789".Contains(cc.Substring(i, 1)) = False Then
                                    Throw New Exception("Nº de cuenta contable incorrecta")
                                End If
                            Next
                        End If

                    Case "cif"
                        If Not e.Value Is Nothing Then
                            If e.Value.ToString <> "" Then
                                ' The document is completed with its computed letter and then
                                ' checked; if the result differs from the typed value in upper
                                ' case, it replaces ra.CIF.
                                Dim LetraNif As String = tsl5.Utilidades.CalculoLetraCif(e.Value)
                                Dim val As ValidarDocumentoIdentidad = ValidarDocumentoIdentidad.CompruebaNif(LetraNif)
                                If Not val.EsCorrecto Then
                                    Throw New Exception("El Documento de Identidad es incorrecto")
                                Else
                                    If LetraNif <> e.Value.ToString.ToUpper Then
                                        ra.CIF = LetraNif
                                        ValorOriginalCambiado = LetraNif
                                    End If
                                    ' Only for a new entity: the CIF is looked up in a separate
                                    ' short-lived context, leaving bd untouched; if the user
                                    ' accepts, the existing entity is loaded in place of the new
                                    ' one and the control switches to view mode.
                                    If Estado = EstadosAplicacion.Nuevo Then
                                        'comprobamos si este cliente ya existe
                                        Dim micliente As entidades
                                        Using misgestionseltefenEntities As gestionseltefenEntities = gestionseltefenEntities.NuevoContexto(True, False, True, Nothing, True, Nothing)
                                            micliente = (From x In misgestionseltefenEntities.entidades Where x.CIF = LetraNif).FirstOrDefault
                                        End Using

                                        If micliente IsNot Nothing Then
                                            If DXMessageBox.Show("Atención ya existe un asegurado con ese DNI ¿Desea recuperar los datos de ese Asegurado", "Atencion", MessageBoxButton.YesNo) = MessageBoxResult.Yes Then
                                                _idEntidad = micliente.idEntidad
                                                EstableceDCPrincipal(False, False, True)
                                                Estado = EstadosAplicacion.SoloVisualizar
                                            End If
                                        End If
                                    End If
                                End If
                            End If

                        End If
                    ' Checked only when non-empty and different from the stored code. It must have
                    ' five characters and its first two must be a province code, so "28013" needs
                    ' province "28".
                    Case "codigopostaltmp"
                        If Not e.Value Is Nothing Then
                            If e.Value.ToString <> "" AndAlso e.Value.ToString <> ra.CodigoPostalTmp Then
                                Dim CodPostal As String = e.Value.ToString
                                If CodPostal.Length <> 5 Then
                                    Throw New TSException("El código postal no es correcto", "ERROR_SIMPLE.CODIGOPOSTAL_CONTRARIO_INCORRECTO", Nothing)
                                End If
                                Dim CodProvincia As String = CodPostal.Substring(0, 2)
                                If Not (From x In bd.provincias Where x.CodigoProvincia = CodProvincia).Any Then
                                    Throw New Exception("El código postal no es correcto")
                                End If

                                ' The number of rows for the code picks the path: none opens a
                                ' dialog to add it, after which the new row gives the
                                ' municipality; one gives it directly; several let the user
                                ' choose. Cancelling either dialog rejects the value.
                                Select Case (From x In bd.codigospostales Where x.CodigoPostal = CodPostal).Count
                                    Case 0
                                        Dim dxwAgregar As New dxwAgregarNuevoCodigoPostal(CodPostal)
                                        If dxwAgregar.ShowDialog Then
                                            Dim cod As codigospostales = (From x In bd.codigospostales Where x.CodigoPostal = CodPostal).First
                                            ra.CodigoPoblacionTmp = cod.CodigoMunicipio
                                        Else
                                            Throw New TSException("El código postal no es correcto", "ERROR_SIMPLE.CODIGOPOSTAL_CONTRARIO_INCORRECTO", Nothing)
                                        End If
                                    Case 1
                                        Dim cod As codigospostales = (From x In bd.codigospostales Where x.CodigoPostal = CodPostal).First
                                        ra.CodigoPoblacionTmp = cod.CodigoMunicipio
                                    Case Else
                                        Dim dxwselec As New dxwMunicipios(bd, CodPostal)
                                        If dxwselec.ShowDialog Then
                                            ra.CodigoPoblacionTmp = dxwselec.CodigoMunicipio
                                        Else
                                            Throw New TSException("El código postal no es correcto", "ERROR_SIMPLE.CODIGOPOSTAL_CONTRARIO_INCORRECTO", Nothing)
                                        End If
                                End Select
                            End If
                        End If
                    ' A 20-character value starting with a digit is read as a Spanish bank
                    ' account: bank (characters 1-4), branch (5-8), check digits (9-10) and
                    ' account (11-20). The check digits are recomputed and compared, and the
                    ' account is turned into an ES IBAN that replaces ra.IBAN. Any other value
                    ' must pass IBANCorrecto.
                    Case "iban"
                        If Not e.Value Is Nothing AndAlso e.Value <> "" Then
                            Dim cp As String = e.Value
                            If cp <> "" Then
                                If cp.Length = 20 AndAlso "0123456789".Contains(cp.Substring(0, 1)) Then
                                    Dim dc As String = tsl5.Bancos.Genericas.CalcularDigitoControlBancario(cp.Substring(0, 4), cp.Substring(4, 4), cp.Substring(10, 10))
                                    If dc <> cp.Substring(8, 2) Then
                                        Throw New Exception("El dígito de control bancario es erroneo.")
                                    End If
                                    Dim iban As String = tsl5.Bancos.Genericas.CalcularIBAN("ES", cp.Substring(0, 4), cp.Substring(4, 4), cp.Substring(8, 2), cp.Substring(10, 10))
                                    ra.IBAN = iban
                                    ValorOriginalCambiado = True
                                Else
                                    If Not tsl5.Bancos.Genericas.IBANCorrecto(cp) Then
                                        Throw New Exception("IBAN incorrecto.")
                                    End If
                                End If
                            End If
                        End If
                    ' Length must be 9, 11 or 12, and a 12-character value must start with "+".
                    ' After leading "+" signs are removed every character must be a digit, so
                    ' "+12345678901" passes with eleven digits.
                    Case "telefono1", "telefono2"
                        If Not e.Value Is Nothing Then
                            If e.Value.ToString <> "" Then
                                Dim t As String = e.Value.ToString
                                If t.Length <> 9 And t.Length <> 11 And t.Length <> 12 Then
                                    Throw New Exception("Nº de teléfono incorrecto")
                                End If
                                If t.Length = 12 And Not t.StartsWith("+") Then
                                    Throw New Exception("Nº de teléfono incorrecto")
                                End If
                                t = t.TrimStart("+"c)
                                For i As Integer = 0 To t.Length - 1
                                    If "0123456789".Contains(t.Substring(i, 1)) = False Then
                                        Throw New Exception("Nº de teléfono incorrecto")
                                    End If
                                Next
                            End If
                        End If
                End Select
            End If
        Catch ex As Exception
            ' Same key as the one cleared at the start, so the next validation of this field
            ' replaces it.
            Dim i As String = "validando-"
            If p IsNot Nothing Then
                i = i & p.NombreCampo
            End If
            ev = New ErrorValidacion(i, sender, ex.Message, ex, DevExpress.XtraEditors.DXErrorProvider.ErrorType.Critical)
            e.IsValid = False
        End Try
    End Sub



    ''' <summary>
    ''' After a save, stores the id, refreshes the history when docked or closes the hosting dialog
    ''' with DialogResult True, then, if the save carried modifications, offers to copy chosen data
    ''' to the entity's active policies.
    ''' </summary>
    Private Sub ap_DespuesGuardar(sender As Object, e As ItemClickEventArgs, OpcionGuardado As Integer) Handles Me.DespuesGuardar
        _idEntidad = CType(Me.DataContext, entidades).idEntidad
        If Not docpanel Is Nothing Then
            gcLogs.ItemsSource = (From x In bd.logs Where x.id = ra.idEntidad And x.Tabla = "ENTIDADES").ToList
        Else
            Dim win As Window = Window.GetWindow(Me)
            win.DialogResult = True
            win.Close()
        End If
        If ActualizarDatos Then
            ' Active policies are those linked through entidadespolizas whose FechaBaja is empty.
            Dim polizas As List(Of polizassg) = (From x In bd.entidadespolizas Where x.idEntidad = Me._idEntidad And x.polizassg.FechaBaja.HasValue = False Select x.polizassg).ToList
            If polizas.Count > 0 Then
                Dim Lista As New List(Of CamposAActualizar)
                Lista.Add(New CamposAActualizar With {.NombreCampo = "Teléfonos", .Actualizar = False, .CodigoCampo = "TELS"})
                Lista.Add(New CamposAActualizar With {.NombreCampo = "Email", .Actualizar = False, .CodigoCampo = "EMAIL"})
                Lista.Add(New CamposAActualizar With {.NombreCampo = "Datos Dirección", .Actualizar = False, .CodigoCampo = "DIR"})
                Lista.Add(New CamposAActualizar With {.NombreCampo = "IBAN", .Actualizar = False, .CodigoCampo = "IBAN"})
                Lista.Add(New CamposAActualizar With {.NombreCampo = "Tipo Pago", .Actualizar = False, .CodigoCampo = "TIPOPAGO"})
                Dim dx As New dxwCamposAActualizar(Lista)
                ' Nothing is copied when the dialog is cancelled or no field is ticked.
                If dx.ShowDialog() AndAlso Lista.Where(Function(x) x.Actualizar).Count > 0 Then
                    For Each pz As polizassg In polizas
                        ' Each ticked field is copied into this entity's link row or into the
                        ' policy; TELS covers both phones.
                        Dim entidadPoliza As entidadespolizas = pz.entidadespolizas.First(Function(x) x.idEntidad = Me._idEntidad)
                        If Lista.First(Function(X) X.CodigoCampo = "TELS").Actualizar Then
                            entidadPoliza.Telefono1 = ra.Telefono1
                        End If
                        If Lista.First(Function(X) X.CodigoCampo = "TELS").Actualizar Then
                            entidadPoliza.Telefono2 = ra.Telefono2
                        End If
                        If Lista.First(Function(X) X.CodigoCampo = "EMAIL").Actualizar Then
                            entidadPoliza.Email = ra.Email
                        End If

                        If Lista.First(Function(X) X.CodigoCampo = "DIR").Actualizar Then
                            entidadPoliza.idDireccion = ra.idDireccionPrincipal
                        End If

                        ' The IBAN goes to the policy only when this entity is its policyholder
                        ' and has an IBAN; receipts not yet in a remesa get it too, those already
                        ' in one keep theirs.
                        If Lista.First(Function(X) X.CodigoCampo = "IBAN").Actualizar And entidadPoliza.EsTomador And ra.IBAN.NothingAVacio <> "" Then
                            pz.IBAN = ra.IBAN
                            For Each rc As recibos In pz.recibos.Where(Function(x) Not x.idRemesa.HasValue).ToList
                                If rc.IBAN.NothingAVacio <> ra.IBAN Then
                                    rc.IBAN = ra.IBAN
                                End If
                            Next
                        End If
                        If Lista.First(Function(X) X.CodigoCampo = "TIPOPAGO").Actualizar And ra.idTipoPago.HasValue Then
                            pz.idTipoPago = ra.idTipoPago
                        End If

                    Next

                    ' One save for all copied values.
                    bd.GuardarCambios()

                End If
            End If
        End If

    End Sub
    ''' <summary>
    ''' Rebinds the principal-address group after an address row is deleted, since
    ''' ra.DireccionPrincipal may have changed.
    ''' </summary>
    Private Sub gcOtrasDirecciones_DespuesEliminar(gc As tsGridControl) Handles gcOtrasDirecciones.DespuesEliminar
        lgDireccionPrincipal.DataContext = ra.DireccionPrincipal
    End Sub

    ''' <summary>
    ''' Opens the record behind a clicked link cell, chosen by the column's field name, taking the
    ''' id from the current row of the grid concerned.
    ''' </summary>
    Private Sub ap_Enlazar(Celda As EditGridCellData, Defecto As Boolean) Handles Me.Enlazar
        Select Case Celda.Column.FieldName.ToLower
            Case "poliza"
                Dim gc As GridControl = DirectCast(gcPolizasAgrarios, GridControl)
                Dim idPoliza As Integer = DirectCast(gc.CurrentItem, vf_polagrextendidas).idPolizaAgrario
                Dim ucPoliza As New ucPolizaAgrario(idPoliza)
                FuncionesDinamicas.AbrirAp(ucPoliza, "")
            ' Opens a new ucEntidad in log mode for the selected history row.
            Case "idlog"
                Dim logActual As logs = DirectCast(gcLogs, GridControl).CurrentItem
                Dim idlogActual As Integer = logActual.idLog
                Dim Entidad As New ucEntidad(Nothing)
                Entidad.idLog = logActual.idLog
                FuncionesDinamicas.AbrirAp(Entidad, "")
            ' These column names appear in two grids; the grid's name tells receipts from
            ' policies.
            Case "numeropoliza", "idpoliza"
                Dim idpoliza As Integer
                If Celda.View.DataControl.Name.ToLower = "gcrecibos" Then
                    idpoliza = DirectCast(gcRecibos.CurrentItem, bdGestionSeltefen.vf_recibosextendidos).idPoliza
                Else
                    idpoliza = DirectCast(gcPolizassg.CurrentItem, bdGestionSeltefen.vf_polizasextendidas).idPoliza
                End If

                FuncionesDinamicas.AbrirAp(New ucPolizaSG(idpoliza, Nothing, Nothing), "")
            Case "codigorecibo"
                Dim idrecibo As Integer = DirectCast(gcRecibos.CurrentItem, bdGestionSeltefen.vf_recibosextendidos).idRecibo
                FuncionesDinamicas.AbrirAp(New ucRecibo(idrecibo, Nothing, Nothing), "")

            Case "razonsocial"
                Dim er As entidades.EntidadRelacionada = gcEntidadesRelacionadas.CurrentItem
                Dim idEntidadAbrir As Integer
                ' Opens the entity at the other end of the relation: the child when this one is
                ' the parent, otherwise the parent.
                If er.TipoRelacion = entidades.EntidadRelacionada.TipoRelacionEntidadEnum.EsPadreDeLaOtra Then
                    idEntidadAbrir = er.EntRel.idEntidadHijo
                Else
                    idEntidadAbrir = er.EntRel.idEntidadPadre
                End If
                FuncionesDinamicas.AbrirAp(New ucEntidad(idEntidadAbrir), "")
            ' Writes the mail's attachment to a random file with the same extension and opens it
            ' with its associated program.
            Case "ficheroadjunto"
                Dim f As correos = gcCorreos.CurrentItem
                Dim bytes() As Byte = f.ficheros.Fichero
                Dim filename As String = tsl5.Utilidades.ObtieneFicheroAleatorio(Path.GetExtension(f.ficheros.NombreFichero))
                File.WriteAllBytes(filename, bytes)
                Process.Start(filename)
        End Select
    End Sub

    ''' <summary>
    ''' Picks municipality and postal code together from the unfiltered municipality list.
    ''' </summary>
    Private Sub BeCodigoPostal_DefaultButtonClick(sender As Object, e As RoutedEventArgs)
        Dim dx As New dxwMunicipios(bd, "")
        If dx.ShowDialog Then
            ra.CodigoPoblacionTmp = dx.CodigoMunicipio
            ra.CodigoPostalTmp = dx.CodigoPostal
        End If
    End Sub

    Private Sub BtCancelarCodigoPostal_Click(sender As Object, e As RoutedEventArgs)
        ra.CodigoPostalTmp = ""
    End Sub

    ''' <summary>
    ''' On each state change, read-only is turned off unless the context id is "desarrollo" or
    ''' "producción", and the alert is redrawn.
    ''' </summary>
    Private Sub ucEntidad_EstadoCambiado(EstadoAnterior As EstadosAplicacion,
                        EstadoNuevo As EstadosAplicacion) Handles Me.EstadoCambiado
        If gestionseltefenEntities.bdga.id.ToLower <> "desarrollo" And gestionseltefenEntities.bdga.id.ToLower <> "producción" Then
            EstableceSoloLectura(False)
        End If
        EstableceAlerta()
    End Sub

    ''' <summary>
    ''' Runs the action chosen in the container: 1 prints the insurance booklet for this entity, 2
    ''' links another entity.
    ''' </summary>
    Private Sub ucEntidad_EjecutarAccion(sender As Object, e As ItemClickEventArgs, idAccion As Integer) Handles Me.EjecutarAccion
        Select Case idAccion
            Case 1
                ProcesosYListados.CartillaSeguros(bd, ra.idEntidad, GrupoDocumentos)
            Case 2
                Dim de As New dxwEntidades(bd, False, False)
                If de.ShowDialog Then
                    ' Rejects linking the entity to itself or to any entity already at either end
                    ' of one of its relations.
                    If ra.idEntidad = de.idEntidad Then
                        DXMessageBox.Show("No se puede relacionar una entidad consigo misma", "Atención")
                        Exit Sub
                    End If
                    If ra.RelacionesEntreEntidades.Any(Function(x) x.EntRel.idEntidadPadre = de.idEntidad) Then
                        DXMessageBox.Show("Ya estaban relacionadas las entidades")
                        Exit Sub
                    End If
                    If ra.RelacionesEntreEntidades.Any(Function(x) x.EntRel.idEntidadHijo = de.idEntidad) Then
                        DXMessageBox.Show("Ya estaban relacionadas las entidades")
                        Exit Sub
                    End If
                    ' The relation is added through ra.entidadesrelacionadas with the other entity, whose
                    ' name the grid shows. Nothing is stored until the entity is saved.
                    Dim er As New entidadesrelacionadas
                    ra.entidadesrelacionadas.Add(er)
                    With er
                        .idEntidadHijo = de.idEntidad
                        .entidades1 = bd.entidades.First(Function(x) x.idEntidad = de.idEntidad)
                    End With
                    ' Reassigning the source makes the grid reread RelacionesEntreEntidades, new
                    ' row included.
                    gcEntidadesRelacionadas.ItemsSource = ra.RelacionesEntreEntidades
                End If
        End Select
    End Sub

    ''' <summary>
    ''' Checks the record and derives the name fields from RazonSocial by document type; any message
    ''' cancels the save and is returned in MensajesError.
    ''' </summary>
    Private Sub ucEntidad_AntesGuardar(sender As Object, e As ItemClickEventArgs, ByRef Cancelar As Boolean, ByRef MensajesError As Hashtable, EliminacionManual As Integer) Handles Me.AntesGuardar
        Dim m As New Hashtable
        Try
            Select Case ra.CIF.TipoDocumentoIdentidad
                ' Anything that is not a CIF is treated as a person: RazonSocial must read
                ' "Surnames, Name", and an NIF failing EsDNIValido is kept only if the user
                ' chooses to continue.
                Case Is <> ValidarDocumentoIdentidad.TiposDocumentosEnum.Cif
                    If Not ra.RazonSocial.NothingAVacio.Contains(",") Then m.Add("Almacenar_RazonSocialIncorrecta", "La Razón social debe ser Apellidos, Nombre si es una persona física")
                    If Not ra.CIF.EsDNIValido Then
                        If DXMessageBox.Show("Atención, el NIF del tomador es erróneo o no es Español. ¿Desea Continuar?", "Atención", MessageBoxButton.YesNo) = MessageBoxResult.No Then
                            m.Add("Almacenar_NIF_INVALIDO", "El NIF Es inválido")
                        End If
                    End If
                    ' Split at commas: "A B, C" gives Apellidos "A B" and Nombre "C"; with "A, B,
                    ' C" the text after the second comma is dropped.
                    If ra.RazonSocial.Contains(",") And ra.CIF.NothingAVacio <> "" Then
                        ra.Apellidos = ra.RazonSocial.Split(","c)(0).Trim
                        ra.Nombre = ra.RazonSocial.Split(","c)(1).Trim
                    End If
                ' For a company the whole RazonSocial is the name and the surnames are empty.
                Case Else
                    ra.Nombre = ra.RazonSocial
                    ra.Apellidos = ""
            End Select


        Catch ex As Exception
            m.Add("Almacenar_Error_Desconocido", ex.Message)
        End Try
        If m.Count > 0 Then
            MensajesError = m
            Cancelar = True
        Else
            ' Measured here, before saving, while the changes are still pending in bd;
            ' ap_DespuesGuardar reads it.
            ActualizarDatos = (bd.ObjectStateManager.GetObjectStateEntries(EntityState.Modified)).Count > 0
        End If
    End Sub

    ''' <summary>
    ''' Adds a new municipality and postal code and puts them on ra, only while the save button is
    ''' enabled.
    ''' </summary>
    Private Sub BtAñadirCodigoPostal_Click(sender As Object, e As RoutedEventArgs)
        If ContenedorAplicacion.btGuardar.IsEnabled Then
            Dim da As New dxwAgregarNuevoMunicipio("")
            If da.ShowDialog Then
                ra.CodigoPoblacionTmp = da._CodigoMunicipio
                ra.CodigoPostalTmp = da._CodigoPostal
            End If
        End If
    End Sub

    ''' <summary>
    ''' Cancels the grid's own delete and removes the relation from bd instead, so it is deleted
    ''' from the database on the next save; the grid is reassigned to show the change.
    ''' </summary>
    Private Sub gcEntidadesRelacionadas_AntesEliminar(gc As tsGridControl, ByRef Cancelar As Boolean) Handles gcEntidadesRelacionadas.AntesEliminar
        Cancelar = True
        Dim er As entidades.EntidadRelacionada = gcEntidadesRelacionadas.CurrentItem
        If er.TipoRelacion = entidades.EntidadRelacionada.TipoRelacionEntidadEnum.EsPadreDeLaOtra Then
            bd.entidadesrelacionadas.DeleteObject(er.EntRel)
        Else
            bd.entidadesrelacionadas.DeleteObject(er.EntRel)
        End If
        gcEntidadesRelacionadas.ItemsSource = ra.RelacionesEntreEntidades
    End Sub

    ''' <summary>
    ''' Keeps the alert block on its first load only, then draws the alert.
    ''' </summary>
    Private Sub TbAlerta_Loaded(sender As Object, e As RoutedEventArgs)
        Try
            If tbAlerta Is Nothing Then
                tbAlerta = sender
                EstableceAlerta()
            End If
        Catch ex As Exception
            FuncionesDinamicas.ErrorNoControladoAp(Me, ex)
            DXMessageBox.Show(ex.Message, "Error")
        End Try
    End Sub

    ''' <summary>
    ''' Shows ra.Avisos prefixed with "Atención: " and starts the sbBlink storyboard on it; with no
    ''' notice the block is hidden but keeps its space. Errors are reported on screen, not thrown.
    ''' </summary>
    Private Sub EstableceAlerta()
        Try
            If Not tbAlerta Is Nothing Then
                If ra.Avisos.NothingAVacio <> "" Then
                    tbAlerta.Visibility = Visibility.Visible
                    tbAlerta.Text = "Atención: " & ra.Avisos
                    Dim s As Storyboard = DirectCast(Me.FindResource("sbBlink"), Storyboard)
                    Storyboard.SetTarget(s, tbAlerta)
                    Me.BeginStoryboard(s)
                Else
                    tbAlerta.Visibility = Visibility.Hidden
                End If
            End If
        Catch ex As Exception
            FuncionesDinamicas.ErrorNoControladoAp(Me, ex)
            DXMessageBox.Show(ex.Message, "Error")
        End Try
    End Sub

    ''' <summary>
    ''' Blocks deletion while the entity has agrarian policies as policyholder or insured, general
    ''' policy links or claims, including claims as repair shop; every reason found is listed.
    ''' </summary>
    Private Sub ucEntidad_AntesEliminar(sender As Object, e As ItemClickEventArgs, ByRef Cancelar As Boolean, ByRef MensajesError As Hashtable, ByRef OmitirPreguntaContinuar As Boolean) Handles Me.AntesEliminar
        Dim m As New Hashtable
        If ra.polizasagrario.Any Then m.Add("Almacenar-POLIZASAGRARIO", "No se puede eliminar ya que tiene polizas de agrario como Tomador")
        If ra.polizasagrario1.Any Then m.Add("Almacenar-POLIZASAGRARIO-ASEGURADO", "No se puede eliminar ya que tiene polizas de agrario como Asegurado")
        If ra.entidadespolizas.Any Then m.Add("Almacenar-POLIZASGENERALES", "No se puede eliminar ya que tiene polizas generales relacionadas")
        If ra.siniestros.Any Then m.Add("Almacenar-SINIESTROS", "No se puede eliminar ya que tiene siniestros relacionados")
        If ra.siniestros1.Any Then m.Add("Almacenar-SINIESTROS-TALLER", "No se puede eliminar ya que tiene siniestros como taller relacionados")
        If m.Count > 0 Then
            MensajesError = m
            Cancelar = True
        End If
    End Sub
End Class
