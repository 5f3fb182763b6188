Imports bdGestionSeltefen
Imports DevExpress.Xpf.Editors
Imports tsWPF
Imports tsWPF.Comun
Imports tsl5

Partial Public Class ucUsuario
    Inherits tsUserControl

#Region "Carga de Datos y Propiedades"

    ''' <summary>
    ''' Entity context created by ObtieneBD; the lookups in EstableceDataContextSecundarios and the
    ''' load in EstableceDCPrincipal all run against it, so ObtieneBD must be called before them.
    ''' </summary>
    Private bd As gestionseltefenEntities
    ''' <summary>
    ''' Id of the user being edited; Nothing means a new record, and DespuesGuardar fills it in
    ''' after the first save.
    ''' </summary>
    Private _idUsuario As Integer?


    Public Sub New(Optional idUsuario As Integer? = Nothing)

        Me._idUsuario = idUsuario

        ' Llamada necesaria para el Diseñador.
        InitializeComponent()
        ' Agregue cualquier inicialización después de la llamada a InitializeComponent().

    End Sub

    ''' <summary>
    ''' Outside the Nuevo state the key is built from the idUsuario of the usuarios entity in
    ''' DataContext, so user 7 gives "usuario.7", and DataContext must already hold that entity.
    ''' </summary>
    Public Overrides ReadOnly Property idRegistroAplicacionActual As String
        Get
            If Estado = EstadosAplicacion.Nuevo Then
                Return "Usuario.Nuevo"
            Else
                If Me._idUsuario.HasValue Then
                    Return "usuario." & CType(Me.DataContext, usuarios).idUsuario.ToString
                Else

                    Return "usuario." & CType(Me.DataContext, usuarios).idUsuario.ToString
                End If
            End If
        End Get
    End Property

    Public Overrides ReadOnly Property DescripcionRegistro As String
        Get
            Return "Usuario"
        End Get
    End Property

    Public Overrides ReadOnly Property NombreTablaBase As String
        Get
            Return "usuarios"
        End Get
    End Property

    Public Overrides Sub EstableceDataContextSecundarios(Optional Background As Boolean = False)

        Dim gruposusuarios As List(Of gruposusuarios) = (From g In bd.gruposusuarios Select g).ToList
        leGrupo.ItemsSource = gruposusuarios

        cbTema.ItemsSource = (From en In bd.enumeraciones Where en.gruposenumeraciones.Grupo = "TEMAS").ToList

    End Sub

    Public Overrides Sub EstableceTitulo()
        Me.docpanel.Caption = "Usuario"
    End Sub

    Public Overrides Sub Cargado()
        Me.Tipo_ucControlBusqueda = GetType(ucUsuarios)
    End Sub

    Private Sub ucUsuario_AntesGuardar(sender As Object, e As DevExpress.Xpf.Bars.ItemClickEventArgs, ByRef Cancelar As Boolean, ByRef MensajesError As Hashtable, OpcionGuardado As Integer) Handles Me.AntesGuardar

        Dim usuario As usuarios = CType(DataContext, usuarios)

        ' If both boxes are left empty the block below is skipped and the stored hash is kept, so
        ' a user can be saved without changing the password.
        Dim contraseña As String = TryCast(pbeContraseña.EditValue, String)
        Dim contraseña2 As String = TryCast(pbeRepeticion.EditValue, String)
        Dim Mensajes As New Hashtable


        If contraseña <> "" Or contraseña2 <> "" Then
            If contraseña <> contraseña2 Then Mensajes.Add("ALMACENAR-CONTRASEÑA_NO_COINCIDE", "La contraseña no coincide con la repetición")

            ' A mismatch cancels the save and hands the messages back through MensajesError before
            ' anything is hashed.
            If Mensajes.Count > 0 Then
                MensajesError = Mensajes
                Cancelar = True
                Exit Sub
            End If
            'Codificamos la contraseña
            Dim SHA1Contraseña As String = "GarsaNor." & contraseña
            ' The entered text is prefixed with a fixed string and passed to crypt.SHA1, and only
            ' that result is stored in SHA1Passwd.
            SHA1Contraseña = crypt.SHA1(SHA1Contraseña)
            usuario.SHA1Passwd = SHA1Contraseña

            ' Group 1 when none was chosen in leGrupo.
            If usuario.idGrupobd = 0 Then usuario.idGrupobd = 1

        End If

    End Sub

    Private Sub ucUsuario_DespuesGuardar(sender As Object, e As DevExpress.Xpf.Bars.ItemClickEventArgs, OpcionGuardado As Integer) Handles Me.DespuesGuardar
        Dim usuario As usuarios = CType(DataContext, usuarios)
        ' Keeping the saved id makes later reloads fetch this record instead of building a new
        ' one.
        Me._idUsuario = usuario.idUsuario
    End Sub

    Public Overrides Function EstableceDCPrincipal(Optional Background As Boolean = False, Optional FuerzaNuevo As Boolean = False, Optional Refrescar As Boolean = False) As tsWPF.Comun.EstadosAplicacion

        Dim usuario As usuarios
        Dim Estado As EstadosAplicacion
        ' FuerzaNuevo or a missing id yields a fresh usuarios entity in the Nuevo state; otherwise
        ' the row is loaded and marked Modificado.
        If FuerzaNuevo OrElse Not Me._idUsuario.HasValue Then
            usuario = New usuarios
            Estado = EstadosAplicacion.Nuevo
        Else

            ' First throws if no row has that id.
            usuario = (From p In bd.usuarios Select p Where p.idUsuario = Me._idUsuario.Value).First
            Estado = EstadosAplicacion.Modificado
        End If
        DataContext = usuario


        Return Estado

    End Function

    Public Overrides Function ObtieneBD() As Object
        bd = gestionseltefenEntities.NuevoContexto(False, False, True, Nothing, True, Nothing)
        Return bd
    End Function

    Public Overrides Function ObtienePermisos() As tsWPF.Permisos

        ' Permissions are looked up under the "AP.PERMISOS" key for the logged-in user taken from
        ' Utilidades.dsc.
        Return Utilidades.ObtienePermisos(bd, "AP.PERMISOS", Utilidades.dsc.idUsuario)

    End Function


#End Region


End Class
