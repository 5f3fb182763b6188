' Lists commission history records from an Entity Framework context, filtered by an optional date
' range and search text, and opens the related agricultural policy from a row link. The host calls
' ObtieneBD to create the context kept in bd, then EstableceDCPrincipal, which loads data only
' when refreshing or in background mode. Loading goes through ObtieneHistoricoComisionesAsync: it
' reads the filter editors, runs the retrying query either on a worker task or synchronously
' behind a splash screen, and binds the result to the grid and the DataContext.
Imports System
Imports System.Collections.Generic
Imports System.Data
Imports System.Data.Entity
Imports System.Linq
Imports System.Linq.Dynamic
Imports System.ComponentModel
Imports System.Security.Claims
Imports System.Threading.Tasks
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Controls.Primitives
Imports bdGestionSeltefen.gestionseltefenEntities

Imports DevExpress
Imports DevExpress.Mvvm
Imports DevExpress.Xpf.Mvvm
Imports DevExpress.Xpf.Core
Imports DevExpress.Data.Filtering

Imports Microsoft.Win32
Imports tsWPF
Imports tsWPF.Utilidades
Imports tsWPF.Comun

#Region "Control Propiedades y eventos"

#End Region
Public Class ucComisionesPolizas

    Inherits tsUserControl
    Sub New()

        ' Llamada necesaria para el diseñador.
        InitializeComponent()

        ' Agregue cualquier inicialización después de la llamada a InitializeComponent().

    End Sub

    ''' <summary>
    ''' Assigned only in ObtieneBD; the loading methods read it, so ObtieneBD must run before any
    ''' load.
    ''' </summary>
    Private bd As bdGestionSeltefen.gestionseltefenEntities
#Region "Control Nombre y descripcion"
    Public Overrides ReadOnly Property idRegistroAplicacionActual() As String
        Get
            Return "ComisionesPolizas"

        End Get
    End Property
    Public Overrides ReadOnly Property DescripcionRegistro() As String
        Get
            Return "Comisiones Polizas"
        End Get
    End Property
    Public Overrides ReadOnly Property NombreTablaBase() As String
        Get
            Return "historicocomisiones"
        End Get
    End Property
    Public Overrides Sub EstableceDataContextSecundarios(Optional Background As Boolean = False)

    End Sub
    Public Overrides Sub EstableceTitulo()
        docpanel.Caption = "Comisiones Pólizas"
    End Sub
    Public Overrides Sub Cargado()

    End Sub
    ''' <summary>
    ''' With neither flag set nothing is loaded and the control only reports the listing state, so
    ''' the list stays empty until a refresh or a search.
    ''' </summary>
    Public Overrides Function EstableceDCPrincipal(Optional Background As Boolean = False, Optional FuerzaNuevo As Boolean = False, Optional Refrescar As Boolean = False) As EstadosAplicacion
        If Background Or Refrescar Then
            ObtieneHistoricoComisionesAsync(bd, Background)
        End If
        Return EstadosAplicacion.EstadoListado
    End Function
    Public Overrides Function ObtieneBD() As Object
        bd = bdGestionSeltefen.gestionseltefenEntities.NuevoContexto(False, False, True, Nothing, True, Nothing)
        Return bd
    End Function
    Public Overrides Function ObtienePermisos() As Permisos
        Dim permisos As Permisos
        permisos = bdGestionSeltefen.Utilidades.ObtienePermisos(bd, "AP.SEG-AGRARIOS", bdGestionSeltefen.Utilidades.dsc.idUsuario)
        ' Creating new records is turned off whatever the permission lookup returned.
        permisos.Nuevos = False
        Return permisos
    End Function
#End Region

#Region "Control directivas"
#End Region


    ''' <summary>
    ''' Builds the query in stages: optional text search, then inclusive date bounds on
    ''' fechaLiquidacion, then newest first with the id as tie-breaker so rows sharing a date keep a
    ''' fixed order.
    ''' </summary>
    Function ObtieneHistoricoComisiones(ByRef DataContext As Object, BackGround As Boolean, FechaInicio As DateTime?, FechaFin As DateTime?, TextoBusqueda As String) As List(Of bdGestionSeltefen.historicocomisiones)
        Dim comisiones As List(Of bdGestionSeltefen.historicocomisiones) = Nothing
        Dim i As Integer = 0

        ' Retries the whole query on any exception; after the fourth failed attempt it throws
        ' the last exception to the caller.
        While True
            Try

                Dim q As IQueryable(Of bdGestionSeltefen.historicocomisiones) = Nothing
                ' In Visual Basic a Nothing string also equals "", so Nothing skips the search as
                ' well.
                If TextoBusqueda <> "" Then
                    Dim dm(0) As Object
                    Dim cm(), ca() As String
                    cm = {"polizasagrario.anoContable"}
                    ca = {"polizasagrario.agentes.Nombre", "polizasagrario.entidades.RazonSocial"}
                    ' The year field and the agent-name and entity-name fields go in separate
                    ' arrays and are joined with "and"; the resulting dynamic LINQ expression is
                    ' applied with dm, a one-element array left as Nothing.
                    Dim exp = tsWPF.Utilidades.Varias.GeneraExpresionBusqueda(TextoBusqueda, cm, ca, , , "and")
                    q = bd.historicocomisiones.Where(exp, dm)
                Else
                    q = bd.historicocomisiones.AsQueryable()
                End If

                If FechaInicio IsNot Nothing Then
                    ' The bounds compare the full value, time included: FechaFin of 31 March at
                    ' midnight excludes a row liquidated later that day.
                    Dim fechaDesde As Date = FechaInicio.Value
                    q = q.Where(Function(x) x.fechaLiquidacion >= fechaDesde)
                End If
                If FechaFin IsNot Nothing Then
                    Dim fechaHasta As Date = FechaFin.Value
                    q = q.Where(Function(x) x.fechaLiquidacion <= fechaHasta)
                End If

                q = q.OrderByDescending(Function(x) x.fechaLiquidacion).ThenByDescending(Function(x) x.idHistoricoComisiones)

                comisiones = q.ToList
                Exit While
            Catch ex As Exception
                ' Failures one to three retry; the fourth makes i equal 4 and rethrows.
                i += 1
                If i > 3 Then
                    Throw
                End If
            End Try
        End While
        Return comisiones
    End Function
#Region "Control Gridcontrol"
    Private Sub ucComisionesPolizas_Enlazar(Celda As DevExpress.Xpf.Grid.EditGridCellData, Defecto As Boolean) Handles Me.Enlazar
        ' CurrentItem is read late-bound, so the current row must expose idPolizaAgrario.
        Dim id As Integer = gc.CurrentItem.idPolizaAgrario
        FuncionesDinamicas.AbrirAp(New ucPolizaAgrario(id), "")
    End Sub
#End Region


#Region "Control Busquedas y Filtros"

    Private Sub BtBuscar_Click(sender As Object, e As RoutedEventArgs)
        ' A search always runs in foreground mode, behind the splash screen.
        ObtieneHistoricoComisionesAsync(bd, False)
    End Sub


#End Region
#Region "Control Botonera y Estados"
#End Region

#Region "Asincronos"
    ''' <summary>
    ''' Being Async Sub, callers cannot await it, so they return before a background load ends;
    ''' every error is handled inside.
    ''' </summary>
    Async Sub ObtieneHistoricoComisionesAsync(bd As bdGestionSeltefen.gestionseltefenEntities, Background As Boolean)
        Try
            Dim dt As List(Of bdGestionSeltefen.historicocomisiones) = New List(Of bdGestionSeltefen.historicocomisiones)
            Dim ffInicio As DateTime? = Nothing
            Dim ffFin As DateTime? = Nothing

            ' The editors are read here on the UI thread because the worker task started below
            ' cannot touch the controls.
            If teFechaInicio.EditValue IsNot Nothing Then ffInicio = teFechaInicio.EditValue
            If teFechaFin.EditValue IsNot Nothing Then ffFin = teFechaFin.EditValue
            Dim txt As String = teBusqueda.Text.Trim

            If Background Then

                ' The container stays disabled during the background query; Finally re-enables it.
                ContenedorAplicacion.IsEnabled = False
                Await Task.Run(Sub()
                                   dt = ObtieneHistoricoComisiones(bd, Background, ffInicio, ffFin, txt)
                               End Sub)


            Else
                ' The splash is shown only if none is open, then its text is set.
                If Not DXSplashScreen.IsActive Then
                    DXSplashScreen.Show(Of tsWPF.SplashScreenJalberen)(StartupLocation:=WindowStartupLocation.CenterScreen)
                End If
                DXSplashScreen.SetState("Buscando Pólizas ...")
                dt = ObtieneHistoricoComisiones(bd, Background, ffInicio, ffFin, txt)

            End If
            ' When the query gave up after its retries, its exception reaches the Catch below
            ' and both bindings keep their previous values.
            gc.ItemsSource = dt
            Me.DataContext = dt

        Catch ex As Exception
            ' The splash is closed before the message box so it does not cover it; Finally checks
            ' IsActive again, so it is not closed twice.
            If DXSplashScreen.IsActive Then
                DXSplashScreen.Close()
            End If
            DXMessageBox.Show(ex.Message, "Error")
        Finally
            ContenedorAplicacion.IsEnabled = True
            If DXSplashScreen.IsActive Then
                DXSplashScreen.Close()
            End If
        End Try
    End Sub
#End Region
End Class
