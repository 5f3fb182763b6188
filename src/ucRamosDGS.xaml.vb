' A grid screen that lists ramosdgs records, optionally narrowed by a text search and by whether a
' record is linked through ramosdgscompania to the ramo whose Codigo is "9999". ObtieneBD creates
' the context kept in bd, and ObtienePermisos, the search and the loading all read that field, so
' they depend on it being set first. Loading always goes through ObtieneRamosAsync, which runs
' ObtieneRamos and binds the result to the grid and DataContext. Enlazar opens the selected row in
' a ucRamoDGS screen.
Imports System.Linq.Dynamic
Imports System.Windows
Imports bdGestionSeltefen
Imports DevExpress.Data.Filtering
Imports DevExpress.Xpf.Core
Imports DevExpress.Xpf.Editors
Imports DevExpress.Xpf.Grid
Imports DevExpress.Xpf.LayoutControl
Imports System.Data.Objects
Imports tsWPF

Public Class ucRamosDGS
    Inherits tsWPF.tsUserControl
    Public Overrides ReadOnly Property idRegistroAplicacionActual() As String
        Get
            Return "RamosDGS"
        End Get
    End Property
    Public Overrides ReadOnly Property DescripcionRegistro As String
        Get
            Return "RamosDGS"
        End Get
    End Property
    Public Overrides ReadOnly Property NombreTablaBase() As String
        Get
            Return "ramosdgs"
        End Get
    End Property
    Public Overrides Sub EstableceDataContextSecundarios(Optional Background As Boolean = False)

    End Sub
    Public Overrides Sub EstableceTitulo()
        docpanel.Caption = "Ramos DGS"
    End Sub
    Public Overrides Sub Cargado()

    End Sub
    ''' <summary>
    ''' Field names that the search text is matched against when GeneraExpresionBusqueda builds the
    ''' filter.
    ''' </summary>
    Dim _CamposBusquedaAlfabeticos() As String = {"Descripcion", "Clave"}
    Public Sub New()
        InitializeComponent()
    End Sub
    Private bd As gestionseltefenEntities
    Private Sub ucRamosDGS_Enlazar(Celda As EditGridCellData, Defecto As Boolean) Handles MyBase.Enlazar
        ' Only the first selected row is used, and at least one must be selected or
        ' SelectedItems(0) fails.
        Dim ramoDGS = CType(gc.SelectedItems(0), ramosdgs)
        Dim idRamoDGS As Integer = ramoDGS.idRamoDGS
        AbrirAp(New ucRamoDGS(idRamoDGS), "")
    End Sub
    Public Overrides Function EstableceDCPrincipal(Optional Background As Boolean = False, Optional FuerzaNuevo As Boolean = False, Optional Refrescar As Boolean = False) As Comun.EstadosAplicacion
        ' Nothing loads unless Background or Refrescar is set, and because ObtieneRamosAsync is an
        ' Async Sub, Pendiente is returned before the data arrives.
        If Background Or Refrescar Then ObtieneRamosAsync(bd, Background)
        Return Comun.EstadosAplicacion.Pendiente
    End Function
    Public Function ObtieneRamos(SoloPendientes As Boolean, TextoBusqueda As String) As List(Of ramosdgs)
        Dim Res As List(Of ramosdgs)
        Dim Reintentos As Integer = 0
        Dim qram As IQueryable(Of ramosdgs) = bd.ramosdgs

        Do
            Try
                Dim Param(0) As Object
                If SoloPendientes Then
                    ' First throws when no ramo has Codigo "9999", and that error goes through the
                    ' retry loop below like any other.
                    Dim idRamoPendiente = bd.ramos.First(Function(x) x.Codigo = "9999").idRamo
                    qram = qram.Where(Function(x) x.ramosdgscompania.Any(Function(y) y.idRamoSeltefen = idRamoPendiente))
                End If
                If TextoBusqueda <> "" Then
                    Dim WhereBusqueda As String = tsWPF.Utilidades.Varias.GeneraExpresionBusqueda(TextoBusqueda, , _CamposBusquedaAlfabeticos, , , "and")
                    ' The where clause is a dynamic LINQ string; Param is a one-element array
                    ' whose element is left at Nothing.
                    Res = qram.Where(WhereBusqueda, Param).ToList
                Else
                    Res = qram.ToList
                End If
                Exit Do
            Catch ex As Exception
                Reintentos += 1
                ' Counts 1 to 3 loop back, so a fourth consecutive failure is rethrown with the
                ' original exception as its inner one.
                If Reintentos > 3 Then Throw New Exception(ex.Message, ex)
            End Try
        Loop
        Return Res
    End Function
    Public Overrides Function ObtieneBD() As Object
        bd = gestionseltefenEntities.NuevoContexto(False, False, True, Nothing, True, Nothing)
        Return bd
    End Function
    Public Overrides Function ObtienePermisos() As tsWPF.Permisos
        Dim ResPermisos = Utilidades.ObtienePermisos(bd, "AP.RAMOS", Utilidades.dsc.idUsuario)
        ' Creating and deleting are turned off here whatever the stored permissions grant.
        ResPermisos.Nuevos = False
        ResPermisos.Eliminar = False
        Return ResPermisos
    End Function
    Private Sub BtBuscar_Click(sender As Object, e As RoutedEventArgs)
        ObtieneRamosAsync(bd, False)
    End Sub
    Public Async Sub ObtieneRamosAsync(bd As gestionseltefenEntities, Background As Boolean)
        Try
            Dim Res As New List(Of ramosdgs)
            Dim TextoBusqueda As String = teBusqueda.Text.Trim
            If Background Then
                ContenedorAplicacion.IsEnabled = False
                ' The checkbox is read on the UI thread before Task.Run, because the worker thread
                ' cannot touch controls.
                Dim SoloPendientes As Boolean = cbSoloPendientes.IsChecked.Value
                Await Task.Run(Sub() Res = ObtieneRamos(SoloPendientes, TextoBusqueda))
            Else
                ' The foreground path queries on the UI thread behind a splash screen instead of
                ' disabling the container.
                If Not DXSplashScreen.IsActive Then DXSplashScreen.Show(Of SplashScreenJalberen)(WindowStartupLocation.CenterScreen, Nothing, SplashScreenClosingMode.Default)
                DXSplashScreen.SetState("Buscando Ramos DGS ...")
                Res = ObtieneRamos(cbSoloPendientes.IsChecked.Value, TextoBusqueda)
            End If
            gc.ItemsSource = Res
            DataContext = Res
        Catch ex As Exception
            If DXSplashScreen.IsActive Then DXSplashScreen.Close()
            DXMessageBox.Show(ex.Message, "Error")
        Finally
            ' Runs on both paths and after errors, so the container is never left disabled.
            ContenedorAplicacion.IsEnabled = True
            If DXSplashScreen.IsActive Then DXSplashScreen.Close()
        End Try
    End Sub
End Class
