' Lists entities from the gestionseltefen data context in the grid gc, either filtered by the
' quick-search text or as a fixed report chosen by the OPAR value in OtrosParametros. ObtieneBD
' creates the context kept in bd, which the permission and query methods then reuse.
' EstableceDCPrincipal decides whether a report is wanted and may start ObtieneEntidadesAsync.
' That method runs ObtieneEntidades on a worker thread or under a splash screen, then binds the
' list. The Enlazar event and the New button open ucEntidad.
Imports System.Linq.Dynamic
Imports System.Windows
Imports DevExpress.Xpf.Core
Imports tsWPF
Imports tsWpf.Comun


Partial Public Class ucEntidades
    Inherits tsWPF.tsUserControl
    Dim bd As bdGestionSeltefen.gestionseltefenEntities
    ''' <summary>
    ''' Only assigned in EstableceDCPrincipal, so Cargado and ObtieneEntidades read False until that
    ''' method has run.
    ''' </summary>
    Dim EsListado As Boolean

    Private Sub ApLineas_Enlazar(Celda As DevExpress.Xpf.Grid.EditGridCellData, Defecto As Boolean) Handles Me.Enlazar
        Dim idEntidad As Integer
        ' If no row is current the cast yields Nothing and reading idEntidad throws.
        idEntidad = DirectCast(gc.CurrentItem, bdGestionSeltefen.entidades).idEntidad
        AbrirAp(New ucEntidad(idEntidad), "")
    End Sub

    ' Campos de búsqueda
    Private _CamposBusquedaNumericos As String() = {"idEntidad"}
    ''' <summary>
    ''' Passed with the numeric list to GeneraExpresionBusqueda to choose which columns the search
    ''' text is matched against.
    ''' </summary>
    Private _CamposBusquedaAlfabeticos As String() = {"RazonSocial", "CIF", "Telefono1", "Telefono2", "Email"}

    Public Overrides ReadOnly Property idRegistroAplicacionActual As String
        Get
            Return "Entidades"
        End Get
    End Property

    Public Overrides ReadOnly Property DescripcionRegistro As String
        Get
            Return "Entidades"
        End Get
    End Property

    Public Overrides ReadOnly Property NombreTablaBase As String
        Get
            Return "entidades"
        End Get
    End Property

    Public Overrides Sub EstableceDataContextSecundarios(Optional Background As Boolean = False)
    End Sub


    Public Overrides Sub EstableceTitulo()
        ' Lowercasing makes the report name match regardless of letter case; any other value,
        ' empty included, gives the generic caption.
        Dim stListado As String = tsWPF.Rutinas.Ttagi(OtrosParametros, "OPAR", "|").ToLower

        Select Case stListado
            Case "listadoclientesnoauto"
                docpanel.Caption = "Listado de Clientes sin pólizas de auto"
            Case Else
                docpanel.Caption = "Entidades"
        End Select

    End Sub

    Public Overrides Sub Cargado()
        ContenedorAplicacion.siEstado.IsVisible = False

        ' Configuracion para listado
        If EsListado Then
            BusquedaRapida.Visibility = Visibility.Collapsed
        End If
    End Sub

    Public Overrides Function EstableceDCPrincipal(Optional Background As Boolean = False, Optional FuerzaNuevo As Boolean = False, Optional Refrescar As Boolean = False) As tsWPF.Comun.EstadosAplicacion

        ' Any non-empty OPAR value turns the control into a report, even one that
        ' ObtieneEntidadesListado does not recognise.
        EsListado = tsWPF.Rutinas.Ttagi(OtrosParametros, "OPAR", "|") <> ""
        ' Otherwise no query runs here and the grid stays empty until the search button is
        ' pressed; reports load at once because their search box is collapsed in Cargado.
        If Background Or Refrescar Or EsListado Then
            ObtieneEntidadesAsync(bd, Background)
        End If

        Return EstadosAplicacion.Consulta
    End Function

    Public Overrides Function ObtieneBD() As Object
        ' Kept in the field because ObtienePermisos and the query methods read bd rather than the
        ' returned object.
        Me.bd = bdGestionSeltefen.gestionseltefenEntities.NuevoContexto(False, False, True, Nothing, True, Nothing)
        Return Me.bd
    End Function

    Public Overrides Function ObtienePermisos() As tsWPF.Permisos
        Dim p As tsWPF.Permisos
        p = bdGestionSeltefen.Utilidades.ObtienePermisos(bd, "AP.ENTIDADES", bdGestionSeltefen.Utilidades.dsc.idUsuario)
        ' Edit and delete are always off; New survives only when the context id, lowercased, is
        ' one of the three listed names and the user's own permission already allowed it.
        p.Eliminar = False
        p.Modificar = False
        p.Nuevos = (bdGestionSeltefen.gestionseltefenEntities.bdga.id.ToLower = "sabado" Or bdGestionSeltefen.gestionseltefenEntities.bdga.id.ToLower = "desarrollo" Or bdGestionSeltefen.gestionseltefenEntities.bdga.id.ToLower = "producción") And p.Nuevos
        Return p
    End Function

    Sub New()

        ' Llamada necesaria para inicializar el diseñador.
        InitializeComponent()

        ' Agregue cualquier inicialización después de la llamada a InitializeComponent().

    End Sub

    ''' <summary>
    ''' Failures are caught and the query is retried. After the fourth failed attempt the last
    ''' exception is rethrown to the caller.
    ''' </summary>
    Public Function ObtieneEntidades(ByRef DataContext As Object, BackGround As Boolean, TextoBusqueda As String) As List(Of bdGestionSeltefen.entidades)
        Dim intentos As Integer = 0
        Dim le As New List(Of bdGestionSeltefen.entidades)
        Do While True
            Try
                If EsListado Then
                    le = ObtieneEntidadesListado()
                Else
                    Dim expresion As String
                    Dim valores(0) As Object
                    If TextoBusqueda <> "" Then
                        ' Terms for each search field are joined with "and".
                        expresion = tsWPF.Utilidades.Varias.GeneraExpresionBusqueda(TextoBusqueda, _CamposBusquedaNumericos, _CamposBusquedaAlfabeticos, Nothing, Nothing, "and")
                        ' Both branches keep only entities with a non-empty CIF, sort by
                        ' RazonSocial and eager-load the address, municipality and province chain.
                        le = bd.entidades.Include("direcciones1.municipios.provincias").
                                            Where(expresion, valores).
                                            Where(Function(x) x.CIF IsNot Nothing AndAlso x.CIF <> "").
                                            OrderBy(Function(x) x.RazonSocial).
                                            ToList
                    Else
                        le = bd.entidades.Include("direcciones1.municipios.provincias").
                                           AsQueryable.
                                           Where(Function(x) x.CIF IsNot Nothing AndAlso x.CIF <> "").
                                            OrderBy(Function(x) x.RazonSocial).
                                            ToList
                    End If
                End If
            Catch ex As Exception
                intentos += 1
                If intentos > 3 Then
                    Throw
                End If
                ' Skips Exit Do so the query is attempted again; a successful pass falls through
                ' to Exit Do.
                Continue Do
            End Try
            Exit Do
        Loop
        Return le
    End Function


    Public Function ObtieneEntidadesListado() As List(Of bdGestionSeltefen.entidades)
        Dim stListado As String = tsWPF.Rutinas.Ttagi(OtrosParametros, "OPAR", "|").ToLower
        Select Case stListado
            Case "listadoclientesnoauto"
                ' First throws if no ramo has Codigo "1".
                Dim idRamo As Integer = bd.ramos.First(Function(x) x.Codigo = "1").idRamo
                Dim hoy As Date = Date.Now.Date
                ' Takes active policies with a receipt due today or later, then ToList so grouping
                ' by the holder's CIF runs in memory. A CIF is kept only if none of its policies
                ' is in that ramo: CIF A with policies in ramos 1 and 3 is dropped, CIF B with
                ' ramos 3 and 5 keeps its first holder.
                Return bd.polizassg.Include("entidadespolizas.entidades").
                        Where(Function(x) x.FechaBaja.HasValue = False And
                            x.recibos.Any(Function(y) y.FechaVencimiento >= hoy)).
                        ToList.
                        GroupBy(Function(x) x.Tomador.CIF).
                        Where(Function(x) x.All(Function(y) y.idRamo <> idRamo)).
                        Select(Function(x) x.First.Tomador).
                        ToList
        End Select


        ' Unrecognised report names give Nothing, which is then bound to the grid.
        Return Nothing
    End Function

    ''' <summary>
    ''' Async Sub, so callers do not wait; every failure is caught here and shown in a message box.
    ''' </summary>
    Public Async Sub ObtieneEntidadesAsync(bd As bdGestionSeltefen.gestionseltefenEntities, Background As Boolean)
        Try
            Dim le As New List(Of bdGestionSeltefen.entidades)
            ' Read on the UI thread because the worker task must not touch the control.
            Dim TextoBusqueda As String = teBusqueda.Text.Trim
            If Background Then
                ' The container is disabled while the worker runs; Finally re-enables it on
                ' success or failure.
                ContenedorAplicacion.IsEnabled = False
                Await Task.Run(Sub() le = ObtieneEntidades(bd, Background, TextoBusqueda))
            Else
                ' Foreground loads run synchronously on the UI thread, with the splash screen
                ' reused if already open.
                If Not DXSplashScreen.IsActive Then DXSplashScreen.Show(Of tsWPF.SplashScreenJalberen)(WindowStartupLocation.CenterScreen, Nothing, SplashScreenClosingMode.Default)
                DXSplashScreen.SetState("Buscando Entidades ...")
                le = ObtieneEntidades(bd, Background, TextoBusqueda)
            End If
            gc.ItemsSource = le
            Me.DataContext = le
        Catch ex As Exception
            If DXSplashScreen.IsActive Then DXSplashScreen.Close()
            DXMessageBox.Show(ex.Message, "Error")
        Finally
            ContenedorAplicacion.IsEnabled = True
            If DXSplashScreen.IsActive Then DXSplashScreen.Close()
        End Try
    End Sub

    Private Sub BtBuscar_Click(sender As Object, e As RoutedEventArgs)
        ' Always takes the foreground path, so the search runs under the splash screen.
        ObtieneEntidadesAsync(bd, False)
    End Sub

    Private Sub ucEntidades_BotonNuevoPulsado() Handles Me.BotonNuevoPulsado
        ' Nothing is passed for an entity that does not exist yet.
        AbrirAp(New ucEntidad(Nothing), "")
    End Sub
End Class
