' Edits one record of the siniestros table and supplies the record identity, title and lookup
' lists that the tsUserControl base works with. The constructor stores the siniestro and optional
' poliza ids before the XAML is built. EstableceDataContextSecundarios fills the combo boxes from
' bd and the container's action list. The identifier and title read Estado, idLog and the
' DataContext cast to siniestros.
Imports System.Data.Entity
Imports bdGestionSeltefen
Imports DevExpress.Utils.CommonDialogs
Imports DevExpress.XtraSpreadsheet.Model
Imports DevExpress.Xpf.Core
Imports DevExpress.Xpf.Editors
Imports DevExpress.Xpf.Grid
Imports ProcesosEIAC_V6.Procesos
Imports tsWPF
Imports tsWPF.Comun

Partial Public Class ucSiniestro
	Inherits tsUserControl
    Private bd As gestionseltefenEntities
	Private gessin As gestionessiniestros
	Private doc As documentossiniestros
	Private ListaGestiones As List(Of tiposgestionsiniestros)
	Private _idSiniestro As Integer?
	Private _idPoliza As Integer?
	''' <summary>
	''' When set, idLog is appended after the siniestro id in both the record identifier and the
	''' panel title.
	''' </summary>
	Friend idLog As Integer?
	Private tbAlerta As System.Windows.Controls.TextBlock

#Region "Helpers"

	Public Overrides ReadOnly Property idRegistroAplicacionActual As String
		Get
			'Cuando no existe PK debemos retornar un identificador unico temporal
			'Ejemplo: Nuevos registros
			If Estado = EstadosAplicacion.Nuevo Then
                Return "Siniestrosg.Nuevo"
            Else
				'Cuando existe PK retornar el valor de la PK
				If idLog.HasValue Then
					Return "siniestrosg." & CType(DataContext, siniestros).idSiniestro.ToString & " R.C.:" & idLog.ToString
				Else
					Return "siniestrosg." & CType(DataContext, siniestros).idSiniestro.ToString
				End If
			End If
		End Get
	End Property

	Public Overrides ReadOnly Property DescripcionRegistro As String
		Get
			Return "Siniestros S.G."
		End Get
	End Property

	Public Overrides ReadOnly Property NombreTablaBase As String
		Get
			Return "siniestros"
		End Get
	End Property

	Public Overrides Sub EstableceDataContextSecundarios(Optional Background As Boolean = False)
        cbCulpa.ItemsSource = (From x In bd.enumeraciones Where x.gruposenumeraciones.Grupo = "CULPA").ToList
        cbTramitacion.ItemsSource = (From x In bd.enumeraciones Where x.gruposenumeraciones.Grupo = "TIPTRA").ToList
		' The full list, with enumeraciones1 loaded through Include, stays in ListaGestiones. Only
		' the combo's copy drops FIN, FESTRO and REAPERTURA and is sorted by DescripcionDetallada.
		ListaGestiones = (From x In bd.tiposgestionsiniestros.Include(Function(x) x.enumeraciones1)).ToList
		cbTipoGestion.ItemsSource = (From x In ListaGestiones Where x.Codigo <> "FIN" And x.Codigo <> "FESTRO" And x.Codigo <> "REAPERTURA").OrderBy(Function(x) x.DescripcionDetallada).ToList

		Dim lista As New List(Of Accion)
		lista.Add(New Accion With {.idAccion = 1, .Descripcion = "CERRAR SINIESTRO"})
		lista.Add(New Accion With {.idAccion = 2, .Descripcion = "REABRIR SINIESTRO"})
		lista.Add(New Accion With {.idAccion = 3, .Descripcion = "IMPRIME PANTALLA SINIESTRO"})
		ContenedorAplicacion.cbAcciones.ItemsSource = lista
		' The list holds three entries here, so action 1 becomes the preselected value.
		If lista.Count > 0 Then
			ContenedorAplicacion.beAcciones.EditValue = lista.First.idAccion
		End If


	End Sub

	Public Sub New(ByVal idSiniestro As Integer?, Optional ByVal idPoliza As Integer? = Nothing)
		_idSiniestro = idSiniestro
		_idPoliza = idPoliza
		InitializeComponent()
	End Sub

	Public Overrides Sub EstableceTitulo()
		' Only Editar reads the DataContext; any other state gets the new-record caption.
		If Estado = EstadosAplicacion.Editar Then
			If idLog.HasValue Then
				Dim slt As siniestros = DataContext
				docpanel.Caption = "Siniestro S.G. " & slt.idSiniestro.ToString & " RC: " & idLog.ToString
				' For siniestro 42 with idLog 7, the Tag becomes "Siniestrosg.42RC: 7".
				docpanel.Tag = "Siniestrosg." & slt.idSiniestro.ToString & "RC: " & idLog.ToString
			Else
				Dim slt As siniestros = DataContext
				docpanel.Caption = "Siniestro S.G. " & slt.idSiniestro.ToString
				docpanel.Tag = "Siniestro S.G." & slt.idSiniestro.ToString
			End If
		Else
			docpanel.Caption = "Siniestro S.G. Nuevo"
			docpanel.Tag = "siniestrosg.Nuevo"
		End If
	End Sub
#End Region 'Helpers

End Class
