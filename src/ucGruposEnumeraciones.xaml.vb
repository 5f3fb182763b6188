' Lists the enumeration groups that are not marked hidden and opens ucGrupoEnumeraciones from that
' list. Both a row link and the New button go there: the link passes the selected group's id, and
' New passes no id. EstableceDCPrincipal reads the bd context that ObtieneBD assigns. On a load
' error it closes any active splash screen and shows the message without rethrowing.
Imports bdGestionSeltefen
Imports DevExpress.Mvvm.Native
Imports System.Data.Entity
Imports System.Data.Objects.SqlClient
Imports System.Dynamic
Imports tsWPF
Public Class ucGruposEnumeraciones
	Inherits tsUserControl

	Dim bd As gestionseltefenEntities

	Public Overrides ReadOnly Property idRegistroAplicacionActual As String
		Get
			Return "GruposEnumeraciones"
		End Get
	End Property

	Public Overrides ReadOnly Property DescripcionRegistro As String
		Get
			Return "Grupos Enumeraciones"
		End Get
	End Property

	Public Overrides ReadOnly Property NombreTablaBase As String
		Get
			Return "gruposenumeraciones"
		End Get
	End Property

	Public Overrides Sub EstableceDataContextSecundarios(Optional Background As Boolean = False)
	End Sub

	Public Overrides Sub EstableceTitulo()
		docpanel.Caption = "Grupos de Enumeraciones"
	End Sub

	Public Overrides Sub Cargado()
		' Of the three screens, only this one sets HabilitarRefresco in Cargado.
		HabilitarRefresco = True
	End Sub

	Public Overrides Function EstableceDCPrincipal(Optional Background As Boolean = False, Optional FuerzaNuevo As Boolean = False, Optional Refrescar As Boolean = False) As Comun.EstadosAplicacion
		Try
			' The query is deferred. The same query object serves as the DataContext and the grid
			' source, so rows are fetched when the grid enumerates it.
			Dim grupos = From g In bd.gruposenumeraciones
						 Where g.Oculto = False
			DataContext = grupos
			gc.ItemsSource = grupos
			Return Comun.EstadosAplicacion.Listado

		Catch ex As Exception
			' The splash screen is closed first so the error box is not hidden behind it.
			If DevExpress.Xpf.Core.DXSplashScreen.IsActive Then
				DevExpress.Xpf.Core.DXSplashScreen.Close()
			End If
			DevExpress.Xpf.Core.DXMessageBox.Show(ex.Message, "Error")
		End Try

	End Function

	Public Overrides Function ObtieneBD() As Object
		bd = gestionseltefenEntities.NuevoContexto(False, False, True, Nothing, True, Nothing)
		Return bd
	End Function

	Public Overrides Function ObtienePermisos() As tsWPF.Permisos
		Return Utilidades.ObtienePermisos(bd, "AP.GRUPOSENUMERACIONES", Utilidades.dsc.idUsuario)
	End Function

	Private Sub ucGruposEnumeraciones_Enlazar(Celda As DevExpress.Xpf.Grid.EditGridCellData, Defecto As Boolean) Handles Me.Enlazar
		' Reads the id late-bound from the first selected row, so with several rows selected only
		' the first one opens.
		Dim id As Integer = gc.SelectedItems(0).idGrupoEnumeracion
		AbrirAp(New ucGrupoEnumeraciones(id), "")
	End Sub

	Private Sub ucGruposEnumeraciones_BotonNuevoPulsado() Handles Me.BotonNuevoPulsado
		AbrirAp(New ucGrupoEnumeraciones(Nothing), "")
	End Sub
End Class
