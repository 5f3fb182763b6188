' Lists "ramos" records from the entity context in a grid, filters them by the search box text,
' and opens a detail view for a new or a selected record. ObtieneBD creates the context held in
' the bd field, and the queries and the permission check use that field, so it has to be assigned
' before they run. ObtieneRamosAsync reads the search text and runs ObtieneRamos, either on a
' worker thread with the container disabled or on the UI thread behind a splash screen. It then
' binds the result to the grid and to DataContext. A single-entry action list opens a removal
' dialog and refreshes the view when the dialog succeeds.
Imports System.Collections.Generic
Imports System.Data.Entity
Imports System.Linq
Imports System.Linq.Dynamic
Imports System.Windows
Imports System.Windows.Controls
Imports DevExpress.Xpf.Bars
Imports DevExpress.Xpf.Core
Imports tsWPF
Imports tsWPF.Utilidades

Partial Public Class ucRamos
    Inherits tsUserControl

    Public Overrides ReadOnly Property idRegistroAplicacionActual As String
        Get
            Return "Ramos"
        End Get
    End Property

    Public Overrides ReadOnly Property DescripcionRegistro As String
        Get
            Return "Ramos"
        End Get
    End Property

    Public Overrides ReadOnly Property NombreTablaBase As String
        Get
            Return "ramos"
        End Get
    End Property

    ''' <summary>
    ''' Field names handed to Varias.GeneraExpresionBusqueda; the alphabetic list includes a dotted
    ''' path into a related record.
    ''' </summary>
    Private _CamposBusquedaNumericos() As String = {"idRamo"}
    Private _CamposBusquedaAlfabeticos() As String = {"Descripcion", "enumeraciones.Descripcion"}

    Private bd As bdGestionSeltefen.gestionseltefenEntities

    Public Overrides Sub EstableceDataContextSecundarios(Optional ByVal Background As Boolean = False)
        ' The list is built only while ItemsSource is still Nothing, so repeated calls keep the
        ' existing list and selection.
        If ContenedorAplicacion.cbAcciones.ItemsSource Is Nothing Then
            Dim Lista As New List(Of Accion)
            Lista.Add(New Accion With {.idAccion = 1, .Descripcion = "ELIMINAR RAMO"})
            ContenedorAplicacion.cbAcciones.ItemsSource = Lista
            ContenedorAplicacion.beAcciones.EditValue = Lista.First.idAccion
        End If
    End Sub

    ''' <summary>
    ''' Only action 1 is handled; a true dialog result triggers RefrescaUC(False, False), and any
    ''' other id does nothing.
    ''' </summary>
    Private Sub ucRamos_EjecutarAccion(sender As Object, e As ItemClickEventArgs, idAccion As Integer) Handles Me.EjecutarAccion
        Select Case idAccion
            Case 1
                Dim dlg As New dxwEliminarRamo
                Dim resultado = dlg.ShowDialog
                If resultado Then
                    RefrescaUC(False, False)
                End If
        End Select

    End Sub

    Public Overrides Sub EstableceTitulo()
        docpanel.Caption = "Ramos"
    End Sub

    Public Overrides Sub Cargado()
    End Sub

    Private Sub ucRamos_Enlazar(Celda As DevExpress.Xpf.Grid.EditGridCellData, Defecto As Boolean) Handles Me.Enlazar
        ' Takes the first selected grid row, cast to ramos, and opens the detail view for its id.
        Dim idRamo = CType(gc.SelectedItems(0), bdGestionSeltefen.ramos).idRamo
        FuncionesDinamicas.AbrirAp(New ucRamo(idRamo), "")
    End Sub

    Public Overrides Function EstableceDCPrincipal(Optional ByVal Background As Boolean = False, Optional ByVal FuerzaNuevo As Boolean = False, Optional ByVal Refrescar As Boolean = False) As Comun.EstadosAplicacion
        ' When neither flag is set, no query runs and the state is returned unchanged.
        If Background Or Refrescar Then
            ObtieneRamosAsync(bd, Background)
        End If
        Return Comun.EstadosAplicacion.Edicion
    End Function

    ''' <summary>
    ''' The query uses the bd field, not the DataContext argument.
    ''' </summary>
    Public Function ObtieneRamos(ByRef DataContext As Object, ByVal BackGround As Boolean, ByVal TextoBusqueda As String) As List(Of bdGestionSeltefen.ramos)
        Dim veces As Integer = 0
        Dim Lista As New List(Of bdGestionSeltefen.ramos)
1:
        Try
            ' The one-element array goes to Dynamic LINQ's Where as its parameter values; an empty
            ' search text skips filtering and loads every row.
            Dim values(0) As [Object]
            If TextoBusqueda <> "" Then
                Dim sCondicion = Varias.GeneraExpresionBusqueda(TextoBusqueda, _CamposBusquedaNumericos, _CamposBusquedaAlfabeticos, Nothing, Nothing, "and")
                Lista = bd.ramos.Where(sCondicion, values).ToList
            Else
                Lista = bd.ramos.ToList
            End If
        Catch ex As Exception
            ' The first failure and the next two retry the query. A fourth failure rethrows
            ' the error so the caller can report it.
            veces += 1
            If veces > 3 Then
                Throw
            Else
                GoTo 1
            End If
        End Try
        Return Lista
    End Function

    Public Overrides Function ObtieneBD() As Object
        bd = bdGestionSeltefen.gestionseltefenEntities.NuevoContexto(False, False, True, Nothing, True, Nothing)
        Return bd
    End Function

    Public Overrides Function ObtienePermisos() As Permisos
        ' Permissions are looked up under the key "AP.RAMOS" for the current user id.
        Return bdGestionSeltefen.Utilidades.ObtienePermisos(bd, "AP.RAMOS", bdGestionSeltefen.Utilidades.dsc.idUsuario)
    End Function

    Private Sub BtBuscar_Click(sender As Object, e As RoutedEventArgs)
        ' The search button always takes the foreground path, with the splash screen.
        ObtieneRamosAsync(bd, False)
    End Sub

    Private Sub ucRamos_BotonNuevoPulsado() Handles Me.BotonNuevoPulsado
        FuncionesDinamicas.AbrirAp(New ucRamo(Nothing), "")
    End Sub

    Public Sub New()
        InitializeComponent()
    End Sub

    ''' <summary>
    ''' As an Async Sub, callers are not made to wait, and errors are reported here instead of being
    ''' passed back.
    ''' </summary>
    Public Async Sub ObtieneRamosAsync(ByVal bd As bdGestionSeltefen.gestionseltefenEntities, ByVal Background As Boolean)
        Try
            Dim Lista As New List(Of bdGestionSeltefen.ramos)
            ' The text is read on the UI thread before any Task.Run, because the worker delegate
            ' only receives the captured string.
            Dim TextoBusqueda As String = teBusqueda.Text.Trim
            If Background Then
                ContenedorAplicacion.IsEnabled = False
                Await Task.Run(Sub() Lista = ObtieneRamos(bd, Background, TextoBusqueda))
            Else
                If Not DXSplashScreen.IsActive Then
                    DXSplashScreen.Show(Of SplashScreenJalberen)(WindowStartupLocation.CenterScreen, Nothing, SplashScreenClosingMode.Default)
                End If
                DXSplashScreen.SetState("Buscando Compañías ...")
                Lista = ObtieneRamos(bd, Background, TextoBusqueda)
            End If
            ' The grid and the control's DataContext receive the same list instance.
            gc.ItemsSource = Lista
            DataContext = Lista
        Catch ex As Exception
            ' The splash screen is closed before the error message is shown.
            If DXSplashScreen.IsActive Then
                DXSplashScreen.Close()
            End If
            DXMessageBox.Show(ex.Message, "Error")
        Finally
            ' Runs on both paths and after errors, re-enabling the container that the background
            ' path disabled.
            ContenedorAplicacion.IsEnabled = True
            If DXSplashScreen.IsActive Then
                DXSplashScreen.Close()
            End If
        End Try
    End Sub

End Class
