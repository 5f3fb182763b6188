' Shows one EIAC claim record from the vf_siniestros_eiac_extendidos view, with five grids of
' child rows filtered by the same EIAC id, and after each save completes the linked claim in
' siniestros. ObtieneBD creates the context held in bd, which every other member reads, so it must
' run first. EstableceDCPrincipal then sets DataContext to the view row, and the title, record id
' and the save and action handlers all cast it back. The single action offered opens the linked
' claim's own screen.
Imports tsWPF
Imports DevExpress.Xpf.Grid
Imports bdGestionSeltefen
Imports tsl5.Extensiones
Imports DevExpress.Xpf.Core
Imports tsl5

Public Class ucSiniestroEIAC
    Inherits tsWPF.tsUserControl
    ''' <summary>
    ''' Context created in ObtieneBD and shared by every query and by the save handler.
    ''' </summary>
    Private bd As gestionseltefenEntities
    ''' <summary>
    ''' Set by the constructor and overwritten after each save with the claim completed there.
    ''' </summary>
    Private _idSiniestro As Integer?
    ''' <summary>
    ''' Fallback policy passed to the claim screen when the view row has no idPoliza.
    ''' </summary>
    Private _idPoliza As Integer?
    ''' <summary>
    ''' Key of the record shown; every query here filters on it.
    ''' </summary>
    Private _idSiniestroEIAC As Integer?
    Public Overrides ReadOnly Property idRegistroAplicacionActual As String
        Get
            ' Casts DataContext, so this is only valid after EstableceDCPrincipal has set the view
            ' row; id 42 gives "Siniestro EIAC.42".
            Return "Siniestro EIAC." & CType(DataContext, vf_siniestros_eiac_extendidos).idSiniestroEIAC.ToString()
        End Get
    End Property
    Public Overrides ReadOnly Property DescripcionRegistro As String
        Get
            Return "Siniestro EIAC"
        End Get
    End Property
    Public Overrides ReadOnly Property NombreTablaBase As String
        Get
            Return "vf_siniestros_eiac_extendidos"
        End Get
    End Property
    ''' <summary>
    ''' Only stores the ids; nothing is loaded until ObtieneBD and EstableceDCPrincipal run.
    ''' </summary>
    Public Sub New(ByVal idSiniestroEiac As System.Nullable(Of Integer), Optional ByVal idSiniestro As Integer? = Nothing, Optional ByVal idPoliza As Integer? = Nothing)
        _idSiniestro = idSiniestro
        _idPoliza = idPoliza
        _idSiniestroEIAC = idSiniestroEiac
        InitializeComponent()
    End Sub
    Public Overrides Sub EstableceDataContextSecundarios(Optional ByVal Background As Boolean = False)
        Dim accionesSiniestros As New List(Of Accion)
        ' One action with id 1, which ucSiniestro_EjecutarAccion handles by opening the claim
        ' screen.
        accionesSiniestros.Add(New Accion With {.idAccion = 1, .Descripcion = "GENERAR SINIESTRO A PARTIR DE "})
        ContenedorAplicacion.cbAcciones.ItemsSource = accionesSiniestros
        ' Preselects the first action so it can be run without choosing one.
        If accionesSiniestros.Count > 0 Then ContenedorAplicacion.beAcciones.EditValue = accionesSiniestros.First.idAccion
        ' Each grid lists rows of the shown EIAC record, most recent first, except the states
        ' grid, which has no ordering.
        gcAccionesEIAC.ItemsSource = (From x In bd.accionessiniestros_eiac Where x.idSiniestroEIAC = _idSiniestroEIAC Order By x.FechaAccion Descending).ToList
        gcActualizacionesEIAC.ItemsSource = (From x In bd.actualizacionessiniestros_eiac Where x.idSiniestroEIAC = _idSiniestroEIAC Order By x.Fecha Descending).ToList
        gcEstadosSiniestrosEIAC.ItemsSource = (From x In bd.estadossiniestros_eiac Where x.idSiniestroEIAC = _idSiniestroEIAC).ToList
        gcExpedientesEIAC.ItemsSource = (From x In bd.expedientessiniestros_eiac Where x.idSiniestroEIAC = _idSiniestroEIAC Order By x.FechaInicio Descending).ToList
        gcPagosEIAC.ItemsSource = (From x In bd.pagossiniestros_eiac Where x.idSiniestroEIAC = _idSiniestroEIAC Order By x.FechaPago Descending).ToList
    End Sub
    Public Overrides Sub EstableceTitulo()
        Dim vSE = CType(DataContext, vf_siniestros_eiac_extendidos)
        ' The caption has a dot and a space before the id and the Tag has neither, so id 42 gives
        ' "Siniestro EIAC. 42" and "Siniestro EIAC42".
        docpanel.Caption = "Siniestro EIAC. " & vSE.idSiniestroEIAC.ToString
        docpanel.Tag = "Siniestro EIAC" & vSE.idSiniestroEIAC.ToString()
    End Sub
    Public Overrides Sub Cargado()
        ' Without Modificar permission the new-item row is removed from all five grids; with it,
        ' the row positions are left unchanged.
        Dim sinPermiso = (Not PermisosConcedidos.Modificar)
        If sinPermiso Then
            tvAccionesEIAC.NewItemRowPosition = NewItemRowPosition.None
            tvActualizacionesEIAC.NewItemRowPosition = NewItemRowPosition.None
            tvEstadosSiniestrosEIAC.NewItemRowPosition = NewItemRowPosition.None
            tvExpedientesEIAC.NewItemRowPosition = NewItemRowPosition.None
            tvPagosEIAC.NewItemRowPosition = NewItemRowPosition.None
        End If
    End Sub
    Public Overrides Function EstableceDCPrincipal(Optional Background As Boolean = False, Optional FuerzaNuevo As Boolean = False, Optional Refrescar As Boolean = False) As Comun.EstadosAplicacion
        Dim vSE As vf_siniestros_eiac_extendidos
        Dim ea As Comun.EstadosAplicacion
        Dim _idPolizaNuevas As Integer?
        _idPolizaNuevas = Nothing
        ' First throws InvalidOperationException when no view row has this id. The state returned
        ' is always ConRegistros, and Background, FuerzaNuevo and Refrescar are not consulted.
        vSE = (From x In bd.vf_siniestros_eiac_extendidos Where x.idSiniestroEIAC = _idSiniestroEIAC).First
        ea = Comun.EstadosAplicacion.ConRegistros
        DataContext = vSE
        Return ea
    End Function
    Public Overrides Function ObtieneBD() As Object
        ' Creates a new context on every call, so entities loaded through an earlier one are not
        ' tracked by this one.
        bd = gestionseltefenEntities.NuevoContexto(False, False, True, Nothing, True, Nothing)
        Return bd
    End Function
    Public Overrides Function ObtienePermisos() As tsWPF.Permisos
        ' Permission set keyed by the code AP.SINIESTROS-SG for the current user.
        Return Utilidades.ObtienePermisos(bd, "AP.SINIESTROS-SG", Utilidades.dsc.idUsuario)
    End Function

    ''' <summary>
    ''' Runs after each save of this screen. It builds missing Contrario (entidades) and Taller
    ''' (entidades1) entities and their addresses from the claim's Tmp fields, saves them, then
    ''' warns when an open claim has no future reminder. Any exception is shown in a message box
    ''' instead of propagating.
    ''' </summary>
    Private Sub ucSiniestro_DespuesGuardar(sender As Object, e As DevExpress.Xpf.Bars.ItemClickEventArgs, OpcionGuardado As Integer) Handles Me.DespuesGuardar
        Try
            ' The screen shows the EIAC claim's view row; the claim it stands for is the one completed here.
            Dim idSin = CType(DataContext, vf_siniestros_eiac_extendidos).idSiniestro
            ' A view row with no linked claim has nothing to complete.
            If Not idSin.HasValue Then Exit Sub
            Dim sn = bd.siniestros.First(Function(x) x.idSiniestro = idSin.Value)
            _idSiniestro = sn.idSiniestro
            Dim eContrario As entidades = Nothing
            ' A new entity is created only when none is linked and RazonSocialContrarioTmp is
            ' non-empty. Otherwise an already linked idEntidadContrario is loaded, so the flag and
            ' address steps below still apply.
            If sn.entidades Is Nothing AndAlso sn.RazonSocialContrarioTmp <> "" Then
                eContrario = New entidades
                sn.entidades = eContrario
                ' CIF is set only when the Tmp value has non-blank text, and it is stored trimmed,
                ' so " B123 " becomes "B123".
                If sn.CifContrarioTmp.NothingAVacio.Trim <> "" Then eContrario.CIF = sn.CifContrarioTmp.Trim
                eContrario.RazonSocial = sn.RazonSocialContrarioTmp
                eContrario.Telefono1 = sn.TelefonoContrario1Tmp
                eContrario.Telefono2 = sn.TelefonoContrario2Tmp
                eContrario.Email = sn.EmailContrarioTmp
                bd.entidades.AddObject(eContrario)
            Else
                If sn.idEntidadContrario.HasValue Then
                    eContrario = (From x In bd.entidades Where x.idEntidad = sn.idEntidadContrario).First
                End If
            End If
            If eContrario IsNot Nothing Then
                ' In the new-entity branch, sn.entidades is the same object as eContrario.
                sn.entidades.EsContrarioSiniestro = True
                ' An address is added only when the entity has none and the Tmp domicile text is
                ' non-empty. Its type is the enumeration coded TIPDIR.CORREO, and First throws if
                ' that code is missing.
                If sn.entidades.direcciones1 Is Nothing AndAlso sn.DomicilioContrarioTmp.ObjetoNothingAVacio <> "" Then
                    Dim dir As New direcciones
                    eContrario.direcciones1 = dir
                    With dir
                        .Direccion = sn.DomicilioContrarioTmp.ObjetoNothingAVacio
                        ' An empty municipality code is stored as Nothing rather than as an empty
                        ' string.
                        .CodigoMunicipio = If(sn.CodigoPoblacionContrarioTmp.ObjetoNothingAVacio <> "", sn.CodigoPoblacionContrarioTmp, Nothing)
                        .CodigoPostal = sn.CodigoPostalContrarioTmp.ObjetoNothingAVacio
                        .idTipo = (From x In bd.enumeraciones Where x.Codigo = "TIPDIR.CORREO").First.idEnumeracion
                    End With
                    bd.direcciones.AddObject(dir)
                End If
            End If
            Dim eTaller As entidades = Nothing
            ' Same steps as for the Contrario entity, using the Taller fields; only one phone is
            ' copied here.
            If sn.entidades1 Is Nothing AndAlso sn.RazonSocialTallerTmp <> "" Then
                eTaller = New entidades
                sn.entidades1 = eTaller
                If sn.CifTallerTmp.NothingAVacio.Trim <> "" Then eTaller.CIF = sn.CifTallerTmp.Trim
                eTaller.RazonSocial = sn.RazonSocialTallerTmp
                eTaller.Telefono1 = sn.TelefonoTallerTmp
                eTaller.Email = sn.EmailTallerTmp
                bd.entidades.AddObject(eTaller)
            Else
                If sn.idEntidadTaller.HasValue Then
                    eTaller = (From x In bd.entidades Where x.idEntidad = sn.idEntidadTaller).First
                End If
            End If
            If eTaller IsNot Nothing Then
                sn.entidades1.EsTaller = True
                If sn.entidades1.direcciones1 Is Nothing AndAlso sn.DomicilioTallerTmp.ObjetoNothingAVacio <> "" Then
                    Dim dir As New direcciones
                    eTaller.direcciones1 = dir
                    With dir
                        .Direccion = sn.DomicilioTallerTmp.ObjetoNothingAVacio
                        .CodigoMunicipio = If(sn.CodigoPoblacionTallerTmp.ObjetoNothingAVacio <> "", sn.CodigoPoblacionTallerTmp, Nothing)
                        .CodigoPostal = sn.CodigoPostalTallerTmp.ObjetoNothingAVacio
                        .idTipo = (From x In bd.enumeraciones Where x.Codigo = "TIPDIR.CORREO").First.idEnumeracion
                    End With
                    bd.direcciones.AddObject(dir)
                End If
            End If

            ' Persists the new entities, addresses and flags in one call, before the reminder
            ' check reads the claim.
            bd.GuardarCambios()

            ' Today's date is taken from the database clock, not from the local machine.
            Dim fhoy = Utilidades.AhoraMysql(bd).Date
            Dim cons = (From x In sn.gestionessiniestros
                        Where x.FechaRecordatorio > fhoy Order By x.FechaRecordatorio).ToList
            ' The warning shows only when sender is set, the claim has no FechaCierre, and it has
            ' no reminder dated after today; a reminder dated today does not count.
            If sender IsNot Nothing And cons.Count = 0 And sn.FechaCierre Is Nothing Then
                DXMessageBox.Show("No existe ningún recordatorio posterior a hoy.", "Atención")
            End If
        Catch ex As Exception
            DXMessageBox.Show(ex.Message, "Error")
        End Try
    End Sub
    ''' <summary>
    ''' Runs the action chosen in cbAcciones; only id 1 exists, so other ids do nothing.
    ''' </summary>
    Private Sub ucSiniestro_EjecutarAccion(sender As Object, e As DevExpress.Xpf.Bars.ItemClickEventArgs, idAccion As Integer) Handles Me.EjecutarAccion
        Dim vSE = CType(DataContext, vf_siniestros_eiac_extendidos)
        Select Case idAccion
            Case 1
                ' The claim the row stands for, or a new claim of its policy when none is linked yet.
                AbrirAp(New ucSiniestro(vSE.idSiniestro, If(vSE.idPoliza, _idPoliza)), "")
        End Select
    End Sub

End Class
