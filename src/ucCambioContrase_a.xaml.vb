Imports bdGestionSeltefen
Imports tsWPF
Imports System.Windows.Media
Imports System.Data.Objects
Imports DevExpress.Xpf.Bars
Imports DevExpress.Xpf.Editors
Imports DevExpress.Xpf.Grid

''' <summary>
''' Screen where the signed-in user changes their own password and theme; it edits one existing
''' usuarios row and never creates or deletes one.
''' </summary>
Public Class ucCambioContrasenna
    Private bd As gestionseltefenEntities

    Public Overrides ReadOnly Property idRegistroAplicacionActual As String
        Get
            Return "CambioContraseña"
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
        ' Theme choices are the enumeraciones rows of group "TEMAS"; the chosen row's
        ' ValorAlfabetico1 becomes the DevExpress theme name after saving.
        cbTema.ItemsSource = (From en In bd.enumeraciones Where en.gruposenumeraciones.Grupo = "TEMAS").ToList
    End Sub
    Public Overrides Sub EstableceTitulo()
        Me.docpanel.Caption = "Cambio Contraseña"
    End Sub
    Public Overrides Sub Cargado()
    End Sub

    Private Sub ucCambioContrasenna_DespuesGuardar(sender As Object, e As ItemClickEventArgs, OpcionGuardado As Integer) Handles Me.DespuesGuardar
        Dim usuario As usuarios = Me.DataContext

        ' The chosen theme is applied at once after a successful save; with no idTema the running
        ' theme is left as it is.
        If usuario.idTema.HasValue Then
            DevExpress.Xpf.Core.ApplicationThemeHelper.ApplicationThemeName = usuario.enumeraciones.ValorAlfabetico1
        End If
    End Sub


    ''' <summary>
    ''' Validates the password boxes and writes the new hash before the save runs; setting Cancelar
    ''' with MensajesError stops the save and reports every failed rule together.
    ''' </summary>
    Private Sub ucCambioContrasenna_AntesGuardar(sender As Object, e As ItemClickEventArgs, ByRef Cancelar As Boolean, ByRef MensajesError As Hashtable, EliminacionManual As Integer) Handles Me.AntesGuardar
        Dim usuario As usuarios = Me.DataContext
        Dim contraseñaActual As String = TryCast(pbeContraseñaActual.EditValue, String)
        Dim contraseñaNueva As String = TryCast(pbeContraseña.EditValue, String)
        Dim contraseñaRepetida As String = TryCast(pbeRepeticion.EditValue, String)
        Dim MensError As New Hashtable

        ' TryCast gives Nothing for an empty editor, and in VB Nothing <> "" is False, so with all
        ' three boxes blank the hash is untouched and only other fields such as theme and scale
        ' are saved.
        If contraseñaNueva <> "" Or contraseñaActual <> "" Or contraseñaRepetida <> "" Then
            ' The current password is checked by hashing it with the same fixed prefix used when
            ' storing and comparing the result with the stored value, so a new password alone
            ' still fails here.
            If tsl5.crypt.SHA1("GarsaNor." & contraseñaActual) <> usuario.SHA1Passwd Then
                MensError.Add("ALMACENAR-CONTRASEÑA_ACTUAL_INCORRECTA", "La contraseña actual no es correcta")
            End If
            ' Example: new "abc" with repeat "abd" adds NO_COINCIDE; a filled current password
            ' with an empty new one adds OBLIGATORIA.
            If contraseñaNueva <> "" Then
                If contraseñaNueva <> contraseñaRepetida Then
                    MensError.Add("ALMACENAR-CONTRASEÑA_NO_COINCIDE", "La contraseña no coincide con la repetición")
                End If
            Else
                MensError.Add("ALMACENAR-CONTRASEÑA_OBLIGATORIA", "La contraseña es obligatoria")
            End If
            If MensError.Count > 0 Then
                MensajesError = MensError
                Cancelar = True
            Else
                ' Only the prefixed hash is stored on the entity, never the typed text.
                Dim NuevoHash As String = tsl5.crypt.SHA1("GarsaNor." & contraseñaNueva)
                usuario.SHA1Passwd = NuevoHash
                ' The user keeps the group chosen on the user screen; group 1 only when it has none, as ucUsuario does.
                If usuario.idGrupobd = 0 Then usuario.idGrupobd = 1
            End If
        End If
        ' The main window's layout zoom is saved with the user on every save, even when the
        ' password is unchanged; if the transform is not a ScaleTransform the stored Escala stays
        ' as it was.
        Dim dwi As dxwInicio = Comun.dwi
        Dim escala As ScaleTransform = TryCast(dwi.DockLayoutManager1.LayoutTransform, ScaleTransform)
        If Not escala Is Nothing Then usuario.Escala = escala.ScaleX


    End Sub



    Public Overrides Function EstableceDCPrincipal(Optional Background As Boolean = False, Optional FuerzaNuevo As Boolean = False, Optional Refrescar As Boolean = False) As tsWPF.Comun.EstadosAplicacion

        ' Loads the session's user; First throws if no row has that id. The result is always
        ' Modificar because this screen never creates users.
        Dim idUsuario As Integer = Utilidades.dsc.idUsuario
        Dim usuario = (From p In bd.usuarios Where p.idUsuario = idUsuario).First
        Me.DataContext = usuario
        Return tsWPF.Comun.EstadosAplicacion.Modificar

    End Function
    Public Overrides Function ObtieneBD() As Object
        bd = gestionseltefenEntities.NuevoContexto(False, False, True, Nothing, True, Nothing)
        Return bd
    End Function

    Public Overrides Function ObtienePermisos() As tsWPF.Permisos
        ' Fixed grants that ignore the user's own permissions: only view and modify, so every user
        ' can reach their own password screen.
        Dim permUsuario As New tsWPF.Permisos
        permUsuario.Consultar = True
        permUsuario.Nuevos = False
        permUsuario.Eliminar = False
        permUsuario.Impresion = False
        permUsuario.Modificar = True
        permUsuario.Otros = False
        Return permUsuario
    End Function

End Class
