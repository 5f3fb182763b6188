Imports bdGestionSeltefen
Imports tsWPF
Imports System.Data.Objects
Imports DevExpress.Xpf.Bars
Imports DevExpress.Xpf.Editors
Imports DevExpress.Xpf.Grid

''' <summary>
''' Editor for one enumeration group, with its enumeraciones child rows edited in a grid on the same
''' screen.
''' </summary>
Public Class ucGrupoEnumeraciones
    Private bd As gestionseltefenEntities
    ''' <summary>
    ''' Key of the group to load; Nothing means a new group is created.
    ''' </summary>
    Private _idGrupo As Integer?
    ''' <summary>
    ''' Current group entity, also read by the cell handler to prefix codes.
    ''' </summary>
    Private ra As gruposenumeraciones

    Public Sub New(Optional idGrupo As Integer? = Nothing)
        _idGrupo = idGrupo
        InitializeComponent()
    End Sub

    Public Overrides ReadOnly Property idRegistroAplicacionActual As String
        Get
            ' A new group may have no Descripcion yet, so a fixed key is returned; for an existing
            ' group a Nothing Descripcion would make ToString throw.
            If Estado = tsWPF.Comun.EstadosAplicacion.Nuevo Then
                Return "Grupo Enumeración .Nuevo"
            Else
                Dim reg = CType(Me.DataContext, gruposenumeraciones)
                Return "Grupo Enumeración." & reg.Descripcion.ToString
            End If
        End Get
    End Property

    Public Overrides ReadOnly Property DescripcionRegistro As String
        Get
            Return "Grupo Enumeraciones"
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
        Me.docpanel.Caption = "Grupo Enumeraciones"
    End Sub
    Public Overrides Sub Cargado()
    End Sub

    Private Sub ucGrupoEnumeraciones_DespuesGuardar(sender As Object, e As ItemClickEventArgs, OpcionGuardado As Integer) Handles Me.DespuesGuardar
        ' Keeps the key produced by the save, so a later reload without FuerzaNuevo fetches this
        ' group instead of starting a new one.
        _idGrupo = CType(Me.DataContext, gruposenumeraciones).idGrupoEnumeracion
    End Sub

    Private Sub ucGrupoEnumeraciones_Enlazar(Celda As EditGridCellData, Defecto As Boolean) Handles Me.Enlazar
    End Sub

    Public Overrides Function EstableceDCPrincipal(Optional Background As Boolean = False, Optional FuerzaNuevo As Boolean = False, Optional Refrescar As Boolean = False) As tsWPF.Comun.EstadosAplicacion
        Dim estado As tsWPF.Comun.EstadosAplicacion
        ' FuerzaNuevo takes precedence over a stored key.
        If FuerzaNuevo OrElse Not _idGrupo.HasValue Then
            ra = New gruposenumeraciones
            estado = tsWPF.Comun.EstadosAplicacion.Nuevo
        Else
            Dim idGrupo As Integer = _idGrupo
            ra = (From X In bd.gruposenumeraciones Where X.idGrupoEnumeracion = idGrupo).First
            estado = tsWPF.Comun.EstadosAplicacion.Modificar
        End If
        Me.DataContext = ra
        ' The grid is bound to the entity's own child collection, so rows edited there are saved
        ' with the group through the same context.
        gcEnumeraciones.ItemsSource = ra.enumeraciones

        Return estado
    End Function

    Public Overrides Function ObtieneBD() As Object
        bd = gestionseltefenEntities.NuevoContexto(False, False, True, Nothing, True, Nothing)
        Return bd
    End Function

    Public Overrides Function ObtienePermisos() As tsWPF.Permisos
        ' Permissions are read through bd, so ObtieneBD must run before this.
        Return Utilidades.ObtienePermisos(bd, "AP.GRUPOSENUMERACIONES", Utilidades.dsc.idUsuario)
    End Function

    Private Sub tvEnumeraciones_CellValueChanged(sender As Object, e As DevExpress.Xpf.Grid.CellValueChangedEventArgs) Handles tvEnumeraciones.CellValueChanged

        Dim FieldName = e.Column.FieldName.ToLower
        Select Case FieldName
            Case "codigo"
                ' Prefixing is done only when both the typed code and the group code are
                ' non-empty.
                If e.Value IsNot Nothing AndAlso ra.Grupo IsNot Nothing AndAlso (e.Value.ToString.Length > 0 And ra.Grupo.Length > 0) Then
                    ' Example: group "TEMAS" and typed "AZUL" gives "TEMAS.AZUL"; typing
                    ' "TEMAS.AZUL" leaves it as it is.
                    If Not e.Value.ToString.StartsWith(ra.Grupo & ".") Then
                        Dim actual As enumeraciones = CType(e.Row, enumeraciones)
                        actual.Codigo = ra.Grupo & "." & e.Value
                    End If
                End If
        End Select

    End Sub
End Class
