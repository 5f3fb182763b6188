' Edit form for a single ramos record. ObtieneBD creates the data context that the other members
' read through bd, so it has to run before the loading, lookup and permission methods.
' EstableceDCPrincipal either creates a new record or loads the one in _idRamo and binds it.
' EstableceDataContextSecundarios fills the lookup combos from enumeration groups, and after a
' save _idRamo takes the stored id.
Imports System.Data.SqlClient
Imports bdGestionSeltefen
Imports System.Windows.Markup
Imports DevExpress.Xpf.Bars
Imports DevExpress.Xpf.Grid
Imports tsWPF.Comun
Imports System.Windows.Threading
Imports DevExpress.Xpf.Docking

Partial Public Class ucRamo
    Inherits tsWPF.tsUserControl

    Private bd As gestionseltefenEntities
    Friend _idRamo As Integer?
    Private ra As ramos

    Sub New(Optional idRamo As Integer? = Nothing)
        InitializeComponent()

        _idRamo = idRamo
    End Sub

    Public Overrides ReadOnly Property idRegistroAplicacionActual As String
        Get
            If Estado = EstadosAplicacion.Nuevo Then
                Return "Ramo.Nuevo"
            Else
                ' Existing records are keyed by their id, so id 42 gives Ramo.42.
                Return "Ramo." & DirectCast(Me.DataContext, ramos).idRamo.ToString
            End If

        End Get
    End Property

    Public Overrides ReadOnly Property DescripcionRegistro As String
        Get
            Return "Ramo"
        End Get
    End Property

    Public Overrides ReadOnly Property NombreTablaBase As String
        Get
            Return "ramos"
        End Get
    End Property

    Public Overrides Sub EstableceDataContextSecundarios(Optional Background As Boolean = False)
        cbFamilia.ItemsSource = bd.enumeraciones.Where(Function(x) x.gruposenumeraciones.Grupo = "FAMRAM").ToList
        cbFamiliaDGS.ItemsSource = bd.enumeraciones.Where(Function(x) x.gruposenumeraciones.Grupo = "FAMDGS").ToList
        cbTipo.ItemsSource = bd.enumeraciones.Where(Function(x) x.gruposenumeraciones.Grupo = "DOCRAM")
    End Sub

    Public Overrides Sub EstableceTitulo()
        ' Reads ra, so EstableceDCPrincipal must have run first.
        docpanel.Caption = "Ramo " & ra.Codigo
    End Sub

    Public Overrides Sub Cargado()
        Tipo_ucControlBusqueda = GetType(GestionSeltefen.ucRamos)
    End Sub

    Public Overrides Function EstableceDCPrincipal(Optional Background As Boolean = False, Optional FuerzaNuevo As Boolean = False, Optional ByVal Refrescar As Boolean = False) As EstadosAplicacion

        Dim est As EstadosAplicacion

        If FuerzaNuevo OrElse Not _idRamo.HasValue Then
            ra = New ramos
            est = EstadosAplicacion.Nuevo
        Else
            ' The id is copied into a plain Integer so the query lambda compares against a
            ' non-nullable value; First throws if no ramo has that id.
            Dim id As Integer = _idRamo.Value
            ra = bd.ramos.First(Function(X) X.idRamo = id)
            est = EstadosAplicacion.Modificar
        End If

        Me.DataContext = ra
        ' The documents grid edits the loaded ramo's own documentosasolicitar collection.
        gcDocumentos.ItemsSource = ra.documentosasolicitar

        Return est

    End Function

    Public Overrides Function ObtieneBD() As Object
        bd = gestionseltefenEntities.NuevoContexto(False, False, True, Nothing, True, Nothing)
        Return bd
    End Function

    Public Overrides Function ObtienePermisos() As tsWPF.Permisos
        Return Utilidades.ObtienePermisos(bd, "AP.RAMOS", dsc.idUsuario)
    End Function

    Private Sub ucRamo_DespuesGuardar(sender As Object, e As ItemClickEventArgs, OpcionGuardado As Integer) Handles Me.DespuesGuardar
        Dim r As ramos = Me.DataContext
        ' Keeping the id lets a later reload open the saved record in Modificar state, so a new
        ' ramo stored with id 7 comes back as record 7 instead of another new one.
        _idRamo = r.idRamo
    End Sub
End Class
