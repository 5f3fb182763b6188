' Lists every user group in a grid and opens ucGrupoUsuarios to edit or create one. A row link
' passes the current row's id, and the New button uses the parameterless constructor, so the
' editor starts with an unsaved group. EstableceDCPrincipal binds the query on the context that
' ObtieneBD assigns. On failure it closes any active splash screen, shows the message, and
' rethrows wrapped, so the caller still sees the error.
Imports bdGestionSeltefen
Imports DevExpress.Mvvm.Native
Imports System.Data.Entity
Imports System.Data.Objects.SqlClient
Imports tsWPF

Public Class ucGruposUsuarios
	Inherits tsWPF.tsUserControl

	Dim bd As gestionseltefenEntities

	Public Overrides ReadOnly Property idRegistroAplicacionActual As String
		Get
			Return "GruposUsuarios"
		End Get
	End Property

	Public Overrides ReadOnly Property DescripcionRegistro As String
		Get
			Return "Grupos Usuarios"
		End Get
	End Property

	Public Overrides ReadOnly Property NombreTablaBase As String
		Get
			Return "gruposusuarios"
		End Get
	End Property

	Public Overrides Sub EstableceDataContextSecundarios(Optional Background As Boolean = False)
	End Sub

	Public Overrides Sub EstableceTitulo()
		docpanel.Caption = "Grupos de Usuario"
	End Sub

	Public Overrides Sub Cargado()
	End Sub

	Private Sub ucGruposUsuarios_BotonNuevoPulsado() Handles Me.BotonNuevoPulsado
		AbrirAp(New ucGrupoUsuarios, "")
	End Sub

	Private Sub ucGruposUsuarios_Enlazar(Celda As DevExpress.Xpf.Grid.EditGridCellData, Defecto As Boolean) Handles Me.Enlazar
		' Uses the focused row (CurrentItem) rather than the selection, cast to gruposusuarios to
		' read idGrupo.
		Dim id As Integer = CType(gc.CurrentItem, gruposusuarios).idGrupo
		AbrirAp(New ucGrupoUsuarios(id), "")
	End Sub

	Public Overrides Function EstableceDCPrincipal(Optional Background As Boolean = False, Optional FuerzaNuevo As Boolean = False, Optional Refrescar As Boolean = False) As Comun.EstadosAplicacion
		Try
			' There is no filter here, unlike the Oculto filter on enumeration groups. The query
			' stays deferred until the grid binds it.
			Dim grupos = From g In bd.gruposusuarios
			DataContext = grupos
			gc.ItemsSource = grupos
			Return Comun.EstadosAplicacion.Listando
		Catch ex As Exception
			If DevExpress.Xpf.Core.DXSplashScreen.IsActive Then
				DevExpress.Xpf.Core.DXSplashScreen.Close()
			End If
			DevExpress.Xpf.Core.DXMessageBox.Show(ex.Message, "Error")
			' The original exception is kept as the InnerException.
			Throw New Exception(ex.Message, ex)
		End Try

	End Function

	Public Overrides Function ObtieneBD() As Object
		bd = gestionseltefenEntities.NuevoContexto(False, False, True, Nothing, True, Nothing)
		Return bd
	End Function

	Public Overrides Function ObtienePermisos() As tsWPF.Permisos
		Return Utilidades.ObtienePermisos(bd, "AP.GRUPOSUSUARIOS", Utilidades.dsc.idUsuario)
	End Function

End Class
