' Edits a single ramosdgs record through the tsWPF base control. ObtieneBD creates the context
' stored in bd, which every other override uses. EstableceDCPrincipal then loads or creates the
' record and lists its company rows. After a save, each linked policy takes the Seltefen ramo of
' its company row.
Imports bdGestionSeltefen
Imports tsWPF
Imports tsb = tsWPF.tsBind

Public Class ucRamoDGS
	Inherits tsWPF.tsUserControl

	Dim bd As gestionseltefenEntities
	''' <summary>
	''' Nothing means a new record. It is set after each save so a later load fetches the stored
	''' row.
	''' </summary>
	Friend _idRamoDGS As Integer?
	Dim ra As ramosdgs

	Public Sub New(Optional idRamoDGS As Integer? = Nothing)
		' Llamada necesaria para el diseñador.
		InitializeComponent()
		_idRamoDGS = idRamoDGS
	End Sub

	Public Overrides ReadOnly Property idRegistroAplicacionActual As String
		Get
			If Estado = Comun.EstadosAplicacion.Nuevo Then
				Return "Ramo DGS.Nuevo"
			Else
				' Assumes EstableceDCPrincipal has already set DataContext to a ramosdgs.
				Return "Ramo DGS." & CType(Me.DataContext, ramosdgs).idRamoDGS.ToString
			End If
		End Get
	End Property
	Public Overrides ReadOnly Property DescripcionRegistro As String
		Get
			Return "Ramo DGS"
		End Get
	End Property

	Public Overrides ReadOnly Property NombreTablaBase As String
		Get
			Return "ramosdgs"
		End Get
	End Property

	Public Overrides Sub EstableceDataContextSecundarios(Optional Background As Boolean = False)
		cbRamoSeltefen.ItemsSource = bd.ramos.OrderBy(Function(x) x.Codigo).ToList
		cbCompañía.ItemsSource = bd.companias.OrderBy(Function(x) x.Codigo).ToList
	End Sub

	Public Overrides Sub EstableceTitulo()
		docpanel.Caption = "Ramo DGS " & ra.Clave
	End Sub

	Public Overrides Sub Cargado()
		Tipo_ucControlBusqueda = GetType(ucRamos)
	End Sub

	Public Overrides Function EstableceDCPrincipal(Optional Background As Boolean = False, Optional FuerzaNuevo As Boolean = False, Optional Refrescar As Boolean = False) As Comun.EstadosAplicacion
		Dim Estado As Comun.EstadosAplicacion
		' FuerzaNuevo wins over any stored id.
		If FuerzaNuevo OrElse Not _idRamoDGS.HasValue Then
			ra = New ramosdgs
			Estado = Comun.EstadosAplicacion.Nuevo
		Else
			Dim idRamoDGS = _idRamoDGS.Value
			' First throws if no row has this id.
			ra = bd.ramosdgs.First(Function(X) X.idRamoDGS = idRamoDGS)
			Estado = Comun.EstadosAplicacion.Edición
		End If

		Me.DataContext = ra
		With gcSubramos
			' Sorted by company code, then entity code, e.g. (A,2),(A,5),(B,1).
			.ItemsSource = ra.ramosdgscompania.OrderBy(Function(x) x.companias.Codigo).ThenBy(Function(x) x.CodigoEntidad).ToList
		End With
		Return Estado
	End Function

	Public Overrides Function ObtieneBD() As Object
		bd = gestionseltefenEntities.NuevoContexto(False, False, True, Nothing, True, Nothing)
		Return bd
	End Function

	Public Overrides Function ObtienePermisos() As tsWPF.Permisos
		Dim p As tsWPF.Permisos

		p = Utilidades.ObtienePermisos(bd, "AP.RAMOS", Utilidades.dsc.idUsuario)
		' Rights come from AP.RAMOS, but creating and deleting are always turned off here.
		p.Nuevos = False
		p.Eliminar = False
		Return p
	End Function

	Private Sub ucRamoDGS_DespuesGuardar(sender As Object, e As DevExpress.Xpf.Bars.ItemClickEventArgs, OpcionGuardado As Integer) Handles Me.DespuesGuardar
		_idRamoDGS = ra.idRamoDGS
		For Each i In ra.ramosdgscompania
			' Policies are matched by idRamoDGSCia, the company row id.
			Dim polizas = bd.polizassg.Where(Function(x) x.idRamoDGSCia = i.idRamoDGSCompania).ToList
			For Each p In polizas
				p.idRamo = i.idRamoSeltefen
			Next
		Next
		' A second save is needed because these policy changes are made after the base save.
		bd.SaveChanges()
	End Sub

End Class
