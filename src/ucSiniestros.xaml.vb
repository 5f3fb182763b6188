' Lists vf_siniestrosextendidos records in a DevExpress grid, filtered by search text,
' creation-date range, a status choice and an own-records flag. EstableceDCPrincipal and the
' search button both go through ObtieneSiniestrosAsync. It reads the filter controls on the UI
' thread, runs ObtieneSiniestros either on a worker task or inline behind a splash screen, and
' binds the result to the grid and DataContext. The bd context is assigned only in ObtieneBD, so
' that must run before ObtienePermisos or any search. Links in grid cells open claim or policy
' detail controls.
Imports System.ComponentModel
Imports System.Data.Objects
Imports System.Linq.Dynamic
Imports System.Windows
Imports bdGestionSeltefen
Imports DevExpress.Xpf.Core
Imports DevExpress.Xpf.Grid
Imports tsWPF
Imports tsWPF.Utilidades
Public Class ucSiniestros
    Inherits tsUserControl


    ''' <summary>
    ''' Shared by the permission lookup and every query, including queries run from the background
    ''' task.
    ''' </summary>
    Dim bd As gestionseltefenEntities
    ''' <summary>
    ''' Passed to GeneraExpresionBusqueda as the numeric and text field lists for free-text search.
    ''' </summary>
    Dim _CamposBusquedaNumericos() As String = New String() {"idSiniestro"}
    Dim _CamposBusquedaAlfabeticos() As String = New String() {"Tomador", "CIFTomador", "NumeroPoliza", "Matricula", "MatriculaContrario", "ReferenciaSeltefenHP", "ReferenciaCompania"}
    Public Sub New()


        ' Llamada necesaria para el diseñador.
        InitializeComponent()

        ' Agregue cualquier inicialización después de la llamada a InitializeComponent().

    End Sub

    Public Overrides ReadOnly Property idRegistroAplicacionActual As String
        Get
            Return "siniestrossg"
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

    End Sub

    Public Overrides Sub EstableceTitulo()
        docpanel.Caption = "Siniestros S.G."

    End Sub

    Public Overrides Sub Cargado()
        HabilitarRefresco = True

    End Sub

    ''' <summary>
    ''' A new record is opened with no id.
    ''' </summary>
    Private Sub Nuevo() Handles MyBase.BotonNuevoPulsado
        AbrirAp(New ucSiniestro(Nothing, Nothing), "")
    End Sub

    Public Overrides Function EstableceDCPrincipal(Optional Background As Boolean = False, Optional FuerzaNuevo As Boolean = False, Optional Refrescar As Boolean = False) As Comun.EstadosAplicacion
        Try
            ' VB binds AndAlso tighter than Or, so this is (Background AndAlso grid loaded) Or
            ' Refrescar: a plain foreground call loads nothing, and a background call reloads only
            ' once the grid already has data.
            If Background AndAlso gc.ItemsSource IsNot Nothing Or Refrescar Then

                ' The search is not awaited, and its errors are handled inside
                ' ObtieneSiniestrosAsync, so this method returns Listado before the data arrives.
                ObtieneSiniestrosAsync(bd, Background, Refrescar)

            End If
        Catch ex As Exception
            If DXSplashScreen.IsActive Then DXSplashScreen.Close()
            DXMessageBox.Show(ex.Message, "Error")

        End Try
        Return Comun.EstadosAplicacion.Listado

    End Function





    Public Overrides Function ObtieneBD() As Object
        bd = gestionseltefenEntities.NuevoContexto(False, False, True, Nothing, True, Nothing)
        Return bd
    End Function
    Public Overrides Function ObtienePermisos() As tsWPF.Permisos
        Dim _Permisos As tsWPF.Permisos = Utilidades.ObtienePermisos(bd, "AP.SINIESTROS-SG", Utilidades.dsc.idUsuario)
        ' Deletion is always disabled here, whatever the stored permissions grant.
        _Permisos.Eliminar = False
        Return _Permisos
    End Function

    Function ObtieneSiniestros(ByRef DataContext As Object, BackGround As Boolean, FechaInicio As Date?, FechaFin As Date?, Todos As Boolean, PendientesRevision As Boolean, SoloUsuario As Boolean, TextoBusqueda As String) As List(Of vf_siniestrosextendidos)
        Dim _Siniestros As New List(Of vf_siniestrosextendidos)
        ' Only the date part is kept, so the reminder test compares against the whole of today.
        Dim _Hoy As Date = Utilidades.AhoraMysql(bd).Date
        Dim _Contador As Integer = 0
        ' The query is tried up to four times. After the fourth failure the exception is passed
        ' on to the caller.
        While True
            Try
                Dim Resultados As IQueryable(Of vf_siniestrosextendidos)

                If TextoBusqueda <> "" Then
                    Dim _Datos() As Object = New Object(0) {}
                    ' The generated expression is applied through Dynamic LINQ with a one-element
                    ' parameter array, and the status filters are then added on top.
                    Dim _exp = GeneraExpresionBusqueda(TextoBusqueda, _CamposBusquedaNumericos, _CamposBusquedaAlfabeticos, , , "and")
                    Resultados = bd.vf_siniestrosextendidos.Where(_exp, _Datos)
                    If Not Todos Then
                        If PendientesRevision Then
                            ' Pending review keeps open records plus closed ones whose reminder
                            ' date is today or earlier; a closed record with no reminder is
                            ' dropped.
                            Resultados = Resultados.Where(Function(x) Not x.FechaCierre.HasValue OrElse (x.FechaProximoRecordatorio.HasValue AndAlso x.FechaProximoRecordatorio <= _Hoy))
                        Else
                            Resultados = Resultados.Where(Function(x) Not x.FechaCierre.HasValue)
                        End If
                    End If
                Else
                    If Todos Then
                        Resultados = bd.vf_siniestrosextendidos
                    Else
                        If PendientesRevision Then
                            Resultados = bd.vf_siniestrosextendidos.Where(Function(x) Not x.FechaCierre.HasValue OrElse (x.FechaProximoRecordatorio.HasValue AndAlso x.FechaProximoRecordatorio <= _Hoy))
                        Else
                            Resultados = bd.vf_siniestrosextendidos.Where(Function(x) Not x.FechaCierre.HasValue)
                        End If

                    End If

                End If

                If FechaInicio.HasValue Then
                    Dim k As Date = FechaInicio.Value.Date
                    ' The range is inclusive by whole days: a start of 5 March 14:30 becomes
                    ' 00:00:00, and an end on the same day becomes 23:59:59.
                    Dim FechaInicio1 As New Date(k.Year, k.Month, k.Day, 0, 0, 0)
                    Resultados = Resultados.Where(Function(x) x.FechaAlta >= FechaInicio1)
                End If
                If FechaFin.HasValue Then
                    Dim k As Date = FechaFin.Value.Date
                    Dim FechaFin1 As New Date(k.Year, k.Month, k.Day, 23, 59, 59)
                    Resultados = Resultados.Where(Function(x) x.FechaAlta <= FechaFin1)
                End If

                If SoloUsuario Then
                    ' Restricts to records whose creator is the logged-in user.
                    Resultados = Resultados.Where(Function(x) x.idUsuarioCreador = Utilidades.dsc.idUsuario)
                End If
                ' ToList executes the query, so a database failure surfaces here and counts as one
                ' attempt; each retry rebuilds the query from the start.
                _Siniestros = Resultados.ToList
                Exit While
            Catch ex As Exception
                _Contador += 1
                ' The counter reaches 4 on the fourth failure, which is then rethrown.
                If _Contador > 3 Then
                    Throw
                End If
            End Try
        End While
        Return _Siniestros

    End Function

    Private Sub btBuscar_Click(sender As Object, e As RoutedEventArgs) Handles btBuscar.Click
        ' A foreground, non-refresh search, so a single match opens directly.
        ObtieneSiniestrosAsync(bd, False, False)

    End Sub

    Private Sub ucSiniestros_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        teBusqueda.SelectAll()
        teBusqueda.Focus()
    End Sub

    ''' <summary>
    ''' Opens a detail control for the current row, chosen by the clicked column: the claim itself
    ''' or its policy.
    ''' </summary>
    Private Sub ucSiniestros_Enlazar(Celda As EditGridCellData, Defecto As Boolean) Handles MyBase.Enlazar
        Dim _Contrato As vf_siniestrosextendidos = gc.CurrentItem
        Select Case Celda.Column.FieldName.ToLower
            Case "idsiniestro"
                Dim _idSiniestro As Integer = _Contrato.idSiniestro
                Dim _ScucSiniestro As New ucSiniestro(_idSiniestro, Nothing)
                AbrirAp(_ScucSiniestro, "")
            Case "numeropoliza"
                Dim Idpoliza As Integer = _Contrato.idPoliza
                Dim _ScucPolizaSG As New ucPolizaSG(Idpoliza, Nothing, Nothing)
                AbrirAp(_ScucPolizaSG, "")
        End Select
    End Sub

    ''' <summary>
    ''' Async Sub: callers cannot await it, and all its errors end in the message box below.
    ''' </summary>
    Public Async Sub ObtieneSiniestrosAsync(bd As gestionseltefenEntities, Background As Boolean, Refrescar As Boolean)
        Try
            Dim _Siniestros As New List(Of vf_siniestrosextendidos)
            Dim FechaInicio As Date? = Nothing
            Dim FechaFin As Date? = Nothing
            ' Filter values are copied into locals here, because the background task must not
            ' touch WPF controls.
            If teFechaInicio.EditValue IsNot Nothing Then FechaInicio = teFechaInicio.EditValue
            If teFechaFin.EditValue IsNot Nothing Then FechaFin = teFechaFin.EditValue
            Dim Todos As Boolean? = rbTodos.IsChecked
            Dim PendientesRevision As Boolean? = rbPendientesRevision.IsChecked
            Dim SoloUsuario As Boolean? = cbSoloUsuario.IsChecked
            Dim TextoBusqueda As String = teBusqueda.Text.Trim
            ' The whole container stays disabled until the Finally block, even when the search
            ' fails.
            ContenedorAplicacion.IsEnabled = False
            If Background Then
                ' The background path shows no splash and never auto-opens a single result.
                Await Task.Run(Sub()
                                   _Siniestros = ObtieneSiniestros(bd, Background, FechaInicio, FechaFin, Todos.Value, PendientesRevision.Value, SoloUsuario.Value, TextoBusqueda)
                               End Sub)
            Else
                If Not DXSplashScreen.IsActive Then DXSplashScreen.Show(Of SplashScreenJalberen)()
                DXSplashScreen.SetState("Buscando Siniestros ...")
                ' The foreground path queries synchronously on the UI thread, behind the splash
                ' screen.
                _Siniestros = ObtieneSiniestros(bd, Background, FechaInicio, FechaFin, Todos.Value, PendientesRevision.Value, SoloUsuario.Value, TextoBusqueda)
                ' Exactly one match outside a refresh opens that record, and the grid is still
                ' filled with the one-row list.
                If _Siniestros.Count = 1 And Not Refrescar Then
                    Dim _idSiniestro As Integer = _Siniestros.First.idSiniestro
                    Dim _ScucSiniestro As New ucSiniestro(_idSiniestro, Nothing)
                    AbrirAp(_ScucSiniestro, "")
                End If
            End If
            gc.ItemsSource = _Siniestros
            DataContext = _Siniestros
        Catch ex As Exception
            ' The splash is closed before the message box so it cannot cover it; Finally closes it
            ' again if it is still active.
            If DXSplashScreen.IsActive Then DXSplashScreen.Close()
            DXMessageBox.Show(ex.Message, "Error")
        Finally
            ContenedorAplicacion.IsEnabled = True
            If DXSplashScreen.IsActive Then DXSplashScreen.Close()
        End Try
    End Sub
End Class
