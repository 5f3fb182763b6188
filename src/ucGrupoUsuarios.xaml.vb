' Shows one user group for editing or creation, together with a grid of that group's users and a
' combo of menu groups. The optional constructor id decides the record: EstableceDCPrincipal loads
' that group in Editing state, or builds a new entity in New state when there is no id. After a
' save, the DespuesGuardar handler stores the saved group's id, so later reloads edit that record.
' The bd context is assigned only in ObtieneBD, and the other queries read it.
Imports bdGestionSeltefen
Imports DevExpress.Mvvm.Native
Imports DevExpress.Xpf.Bars
Imports System.Data.Entity
Imports System.Data.Objects.SqlClient
Imports tsWPF

Public Class ucGrupoUsuarios
	Inherits tsWPF.tsUserControl

	Dim bd As gestionseltefenEntities
	''' <summary>
	''' Holds the group being edited. Nothing means a new, unsaved group.
	''' </summary>
	Dim _idGrupo As Nullable(Of Integer)

	Public Sub New(Optional idGrupo As Nullable(Of Integer) = Nothing)
		MyBase.New()
		InitializeComponent()
		_idGrupo = idGrupo
	End Sub

	Public Overrides ReadOnly Property idRegistroAplicacionActual As String
		Get
			Return "GrupoUsuarios"
		End Get
	End Property

	Public Overrides ReadOnly Property DescripcionRegistro As String
		Get
			Return "Grupo Usuarios"
		End Get
	End Property

	Public Overrides ReadOnly Property NombreTablaBase As String
		Get
			Return "gruposusuarios"
		End Get
	End Property

	Public Overrides Sub EstableceDataContextSecundarios(Optional Background As Boolean = False)
		' Lists every menu group sorted by description. ToList runs the query now, on the current
		' bd.
		cbGrupoMenu.ItemsSource = (From b In bd.gruposmenus
								Order By b.Descripcion
								Select b).ToList()
	End Sub

	Public Overrides Sub EstableceTitulo()
		docpanel.Caption = "Grupo Usuarios"
	End Sub

	Public Overrides Sub Cargado()
	End Sub

	Private Sub ucGrupoUsuarios_DespuesGuardar(sender As Object, e As ItemClickEventArgs, OpcionGuardado As Integer) Handles Me.DespuesGuardar
		' Once the record is saved, DataContext holds the entity with its id set. Keeping that id
		' lets the next reload edit this record instead of opening a fresh one.
		_idGrupo = DirectCast(DataContext, gruposusuarios).idGrupo
	End Sub

	Public Overrides Function EstableceDCPrincipal(Optional Background As Boolean = False, Optional FuerzaNuevo As Boolean = False, Optional Refrescar As Boolean = False) As Comun.EstadosAplicacion
		Dim grupo As gruposusuarios
		Dim le As Comun.EstadosAplicacion

		' With New(Nothing) a blank group opens as Nuevo, and with New(5) group 5 loads as
		' Editando. FuerzaNuevo also clears _idGrupo, so later reloads stay new until a save sets
		' the id again.
		If FuerzaNuevo OrElse Not _idGrupo.HasValue Then
			grupo = New gruposusuarios
			_idGrupo = Nothing
			le = Comun.EstadosAplicacion.Nuevo
		Else
			' First throws when no row has this id.
			grupo = bd.gruposusuarios.First(Function(x) x.idGrupo = _idGrupo)
			le = Comun.EstadosAplicacion.Editando
		End If
		gcUsuarios.ItemsSource = grupo.usuarios
		DataContext = grupo
		Return le

	End Function


	Public Overrides Function ObtieneBD() As Object
		' Each call replaces bd with a new context.
		bd = gestionseltefenEntities.NuevoContexto(False, False, True, Nothing, True, Nothing)
		Return bd
	End Function

	Public Overrides Function ObtienePermisos() As tsWPF.Permisos
		Return Utilidades.ObtienePermisos(bd, "AP.ADMINISTRADORES", Utilidades.dsc.idUsuario)
	End Function

End Class
