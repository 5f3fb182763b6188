Imports bdGestionSeltefen
Imports tsWPF
Imports System.Windows.Media
Imports System.Data.Objects
Imports DevExpress.Xpf.Bars
Imports DevExpress.Xpf.Editors
Imports DevExpress.Xpf.Grid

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
        cbTema.ItemsSource = (From en In bd.enumeraciones Where en.gruposenumeraciones.Grupo = "TEMAS").ToList
    End Sub
    Public Overrides Sub EstableceTitulo()
        Me.docpanel.Caption = "Cambio Contraseña"
    End Sub
    Public Overrides Sub Cargado()
    End Sub

    Private Sub ucCambioContrasenna_DespuesGuardar(sender As Object, e As ItemClickEventArgs, OpcionGuardado As Integer) Handles Me.DespuesGuardar
        Dim usuario As usuarios = Me.DataContext

        If usuario.idTema.HasValue Then
            DevExpress.Xpf.Core.ApplicationThemeHelper.ApplicationThemeName = usuario.enumeraciones.ValorAlfabetico1
        End If
    End Sub


    Private Sub ucCambioContrasenna_AntesGuardar(sender As Object, e As ItemClickEventArgs, ByRef Cancelar As Boolean, ByRef MensajesError As Hashtable, EliminacionManual As Integer) Handles Me.AntesGuardar
        Dim usuario As usuarios = Me.DataContext
        Dim cact As String = TryCast(pbeContraseñaActual.EditValue, String)
        Dim cre As String = TryCast(pbeContraseña.EditValue, String)
        Dim crere As String = TryCast(pbeRepeticion.EditValue, String)
        Dim MensError As New Hashtable

        If cre <> "" Or cact <> "" Or crere <> "" Then
            If tsl5.crypt.SHA1("GarsaNor." & cact) <> usuario.SHA1Passwd Then
                MensError.Add("ALMACENAR-CONTRASEÑA_ACTUAL_INCORRECTA", "La contraseña actual no es correcta")
            End If
            If cre <> "" Then
                If cre <> crere Then
                    MensError.Add("ALMACENAR-CONTRASEÑA_NO_COINCIDE", "La contraseña no coincide con la repetición")
                End If
            Else
                MensError.Add("ALMACENAR-CONTRASEÑA_OBLIGATORIA", "La contraseña es obligatoria")
            End If
            If MensError.Count > 0 Then
                MensajesError = MensError
                Cancelar = True
            Else
                Dim NuevoHash As String = tsl5.crypt.SHA1("GarsaNor." & cre)
                usuario.SHA1Passwd = NuevoHash
                ' The user keeps the group chosen on the user screen; group 1 only when it has none, as ucUsuario does.
                If usuario.idGrupobd = 0 Then usuario.idGrupobd = 1
            End If
        End If
        Dim dwi As dxwInicio = Comun.dwi
        Dim scatu As ScaleTransform = TryCast(dwi.DockLayoutManager1.LayoutTransform, ScaleTransform)
        If Not scatu Is Nothing Then usuario.Escala = scatu.ScaleX


    End Sub



    Public Overrides Function EstableceDCPrincipal(Optional Background As Boolean = False, Optional FuerzaNuevo As Boolean = False, Optional Refrescar As Boolean = False) As tsWPF.Comun.EstadosAplicacion

        Dim gsd As Integer = Utilidades.dsc.idUsuario
        Dim usuario = (From p In bd.usuarios Where p.idUsuario = gsd).First
        Me.DataContext = usuario
        Return tsWPF.Comun.EstadosAplicacion.Modificar

    End Function
    Public Overrides Function ObtieneBD() As Object
        bd = gestionseltefenEntities.NuevoContexto(False, False, True, Nothing, True, Nothing)
        Return bd
    End Function

    Public Overrides Function ObtienePermisos() As tsWPF.Permisos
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
