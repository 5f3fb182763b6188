Imports bdGestionSeltefen
Imports tsWPF
Imports tsWPF.Comun

''' <summary>
''' One imported bank statement (extractosbancarios) with its movements. Opened from
''' ucExtractosBancarios; statements are only created by its import action, so this screen only
''' shows them.
''' </summary>
Public Class ucExtractoBancario
    Inherits tsUserControl

    ''' <summary>
    ''' Created by ObtieneBD; EstableceDCPrincipal and ObtienePermisos query it, so it must exist
    ''' before either runs.
    ''' </summary>
    Private bd As gestionseltefenEntities
    ''' <summary>
    ''' Nothing means a new, unsaved statement; after a save it holds the saved id.
    ''' </summary>
    Friend _idExtracto As Integer?
    ''' <summary>
    ''' The record being shown, also set as the DataContext; EstableceTitulo reads its id, so it
    ''' needs EstableceDCPrincipal to have run first.
    ''' </summary>
    Private ra As extractosbancarios

    Public Sub New(Optional idExtracto As Integer? = Nothing)
        InitializeComponent()
        _idExtracto = idExtracto
    End Sub

    Public Overrides ReadOnly Property idRegistroAplicacionActual As String
        Get
            If Estado = EstadosAplicacion.Nuevo Then Return "ExtractoBancario.Nuevo"
            ' Gives ids like "ExtractoBancario.42", the same text EstableceTitulo puts in
            ' docpanel.Tag.
            Return "ExtractoBancario." & CType(DataContext, extractosbancarios).idExtracto.ToString
        End Get
    End Property

    Public Overrides ReadOnly Property DescripcionRegistro As String
        Get
            Return "Extracto Bancario"
        End Get
    End Property

    Public Overrides ReadOnly Property NombreTablaBase As String
        Get
            Return "extractosbancarios"
        End Get
    End Property

    Public Overrides Sub EstableceDataContextSecundarios(Optional Background As Boolean = False)
    End Sub

    Public Overrides Sub EstableceTitulo()
        If Estado = EstadosAplicacion.Nuevo Then
            docpanel.Caption = "Extracto Bancario Nuevo"
            docpanel.Tag = "ExtractoBancario.Nuevo"
        Else
            docpanel.Caption = "Extracto Bancario " & ra.idExtracto.ToString
            docpanel.Tag = "ExtractoBancario." & ra.idExtracto.ToString
        End If
    End Sub

    Public Overrides Sub Cargado()
        Tipo_ucControlBusqueda = GetType(ucExtractosBancarios)
        GridSeleccion = gcMovimientos
    End Sub

    Public Overrides Function EstableceDCPrincipal(Optional Background As Boolean = False, Optional FuerzaNuevo As Boolean = False, Optional Refrescar As Boolean = False) As EstadosAplicacion
        Dim r As EstadosAplicacion
        ' FuerzaNuevo wins over a known id, so a blank statement can be opened even from a saved
        ' one.
        If FuerzaNuevo OrElse Not _idExtracto.HasValue Then
            ra = New extractosbancarios
            r = EstadosAplicacion.Nuevo
        Else
            Dim id As Integer = _idExtracto.Value
            ' First throws if no statement has that id; the cajas rows are loaded with the
            ' statement.
            ra = bd.extractosbancarios.Include("cajas").First(Function(x) x.idExtracto = id)
            r = EstadosAplicacion.Modificar
        End If
        DataContext = ra
        Return r
    End Function

    Public Overrides Function ObtieneBD() As Object
        bd = gestionseltefenEntities.NuevoContexto(False, False, True, Nothing, True, Nothing)
        Return bd
    End Function

    Public Overrides Function ObtienePermisos() As tsWPF.Permisos
        Dim p = bdGestionSeltefen.Utilidades.ObtienePermisos(bd, "AP.CONTABILIDAD", bdGestionSeltefen.Utilidades.dsc.idUsuario)
        ' Deleting and creating stay off whatever the "AP.CONTABILIDAD" permission grants the
        ' current user.
        p.Eliminar = False
        p.Nuevos = False
        Return p
    End Function

    ' Keeps the saved record's id, so a refresh reloads it, a new one included.
    Private Sub ucExtractoBancario_GuardaId(sender As Object, e As DevExpress.Xpf.Bars.ItemClickEventArgs, OpcionGuardado As Integer) Handles Me.DespuesGuardar
        _idExtracto = ra.idExtracto
    End Sub
End Class
