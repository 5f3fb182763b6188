' Edits one permisos record together with its group and user authorization grids. It also looks up
' the "AP.PERMISOS" permissions. ObtieneBD must run first, because the combo, record and
' permission queries all read bd. _idPermiso decides whether EstableceDCPrincipal creates a new
' record or loads an existing one. After a save, DespuesGuardar stores the new key, so later loads
' and the title use the saved record.
Imports System.Data.Entity
Imports tsWPF
Imports tsWPF.Comun
Imports bdGestionSeltefen
Imports DevExpress.Xpf.Grid
Imports DevExpress.Xpf.Bars

Public Class ucPermiso
    Inherits tsWPF.tsUserControl
    Private bd As gestionseltefenEntities
    ''' <summary>
    ''' Key of the record being edited. Nothing means a new record; it is filled in after the first
    ''' save.
    ''' </summary>
    Private _idPermiso As Integer?

    Public Sub New(idPermiso As Integer?)
        MyBase.New()

        ' Llamada necesaria para inicializar el diseñador
        Me._idPermiso = idPermiso
        InitializeComponent()

        ' Insertar cualquier inicialización después de la llamada a InitializeComponent().

    End Sub

    Public Overrides ReadOnly Property idRegistroAplicacionActual As String
        Get
            If Estado = EstadosAplicacion.NuevoRegistro Then
                Return "Permiso.Nuevo"
            Else
                ' The cast assumes EstableceDCPrincipal has already set DataContext to a permisos
                ' record.
                Return "Permiso." + CType(Me.DataContext, bdGestionSeltefen.permisos).idPermiso.ToString
            End If
        End Get
    End Property

    Public Overrides ReadOnly Property DescripcionRegistro As String
        Get
            Return "Permisos"
        End Get
    End Property

    Public Overrides ReadOnly Property NombreTablaBase As String
        Get
            Return "permisos"
        End Get
    End Property


    Public Overrides Sub EstableceDataContextSecundarios(Optional Background As Boolean = False)

        ' Loads every group and user into lists that feed the cbGrupo and cbUsuario combo boxes.
        Dim grupos = (From gru In bd.gruposusuarios Select gru).ToList
        cbGrupo.ItemsSource = grupos
        Dim usuarios = (From usu In bd.usuarios Select usu).ToList
        cbUsuario.ItemsSource = usuarios
    End Sub

    Public Overrides Sub EstableceTitulo()
        ' For example, when editing record 7 the caption is "Permiso 7" and the tag is
        ' "Permiso.7". A new record gets the "Nuevo" forms instead.
        If Estado = EstadosAplicacion.EdicionRegistro Then
            Dim per As bdGestionSeltefen.permisos = Me.DataContext
            Me.docpanel.Caption = "Permiso " + per.idPermiso.ToString
            Me.docpanel.Tag = "Permiso." + per.idPermiso.ToString
        Else
            Me.docpanel.Caption = "Permiso Nuevo"
            Me.docpanel.Tag = "Permiso.Nuevo"
        End If
    End Sub

    Public Overrides Sub Cargado()

    End Sub

    Public Overrides Function EstableceDCPrincipal(Optional Background As Boolean = False, Optional FuerzaNuevo As Boolean = False, Optional Refrescar As Boolean = False) As EstadosAplicacion
        Dim e As EstadosAplicacion
        Dim p As bdGestionSeltefen.permisos
        ' FuerzaNuevo overrides a stored key, so a blank record is created even after a save.
        If FuerzaNuevo OrElse Not _idPermiso.HasValue Then
            p = New bdGestionSeltefen.permisos
            e = EstadosAplicacion.NuevoRegistro
        Else
            ' The nullable value is copied into a plain Integer, so the query compares against an
            ' ordinary number.
            Dim idPermiso As Integer = _idPermiso.Value
            ' First throws if no row has this key. The record is not created again here.
            p = (From per In bd.permisos Where per.idPermiso = idPermiso).First
            e = EstadosAplicacion.EdicionRegistro
        End If
        ' The record becomes the DataContext, and its two child collections feed the grids. Rows
        ' added in the grids go into those collections on p.
        Me.DataContext = p

        AutorizacionesGruposGridControl.ItemsSource = p.autorizacionesgrupos
        AutorizacionesUsuariosGridControl.ItemsSource = p.autorizacionesusuarios

        Return e

    End Function

    Public Overrides Function ObtieneBD() As Object
        bd = gestionseltefenEntities.NuevoContexto(False, False, True, Nothing, True, Nothing)
        Return bd
    End Function

    Public Overrides Function ObtienePermisos() As tsWPF.Permisos
        Return Utilidades.ObtienePermisos(bd, "AP.PERMISOS", Utilidades.dsc.idUsuario)
    End Function

    Private Sub tvAutorizacionesGrupos_InitNewRow(sender As Object, e As DevExpress.Xpf.Grid.InitNewRowEventArgs) Handles tvAutorizacionesGrupos.InitNewRow

        ' A new group authorization starts with every right switched off.
        AutorizacionesGruposGridControl.SetCellValue(e.RowHandle, "PermitirConsultas", False)
        AutorizacionesGruposGridControl.SetCellValue(e.RowHandle, "PermitirNuevos", False)
        AutorizacionesGruposGridControl.SetCellValue(e.RowHandle, "PermitirModificaciones", False)
        AutorizacionesGruposGridControl.SetCellValue(e.RowHandle, "PermitirEliminaciones", False)
        AutorizacionesGruposGridControl.SetCellValue(e.RowHandle, "PermitirExportar", False)
        AutorizacionesGruposGridControl.SetCellValue(e.RowHandle, "PermitirImpresiones", False)
        AutorizacionesGruposGridControl.SetCellValue(e.RowHandle, "OtrosPermisos", False)

    End Sub

    Private Sub tvAutorizacionesUsuarios_InitNewRow(sender As Object, e As DevExpress.Xpf.Grid.InitNewRowEventArgs) Handles tvAutorizacionesUsuarios.InitNewRow

        ' A new user authorization starts with every right switched off, the same as the group
        ' grid does.
        AutorizacionesUsuariosGridControl.SetCellValue(e.RowHandle, "PermitirConsultas", False)
        AutorizacionesUsuariosGridControl.SetCellValue(e.RowHandle, "PermitirNuevos", False)
        AutorizacionesUsuariosGridControl.SetCellValue(e.RowHandle, "PermitirModificaciones", False)
        AutorizacionesUsuariosGridControl.SetCellValue(e.RowHandle, "PermitirEliminaciones", False)
        AutorizacionesUsuariosGridControl.SetCellValue(e.RowHandle, "PermitirExportar", False)
        AutorizacionesUsuariosGridControl.SetCellValue(e.RowHandle, "PermitirImpresiones", False)
        AutorizacionesUsuariosGridControl.SetCellValue(e.RowHandle, "OtrosPermisos", False)

    End Sub

    Private Sub ucPermiso_DespuesGuardar(sender As Object, e As ItemClickEventArgs, OpcionGuardado As Integer) Handles Me.DespuesGuardar
        ' The key is read back from the saved entity. For a new record this changes _idPermiso
        ' from Nothing to the assigned id, so the next EstableceDCPrincipal loads it in
        ' EdicionRegistro state.
        Dim per As bdGestionSeltefen.permisos = Me.DataContext
        _idPermiso = per.idPermiso
    End Sub
End Class
