' Lists travel settlements with an optional text search and opens a detail form for a chosen or
' new settlement. EstableceDCPrincipal starts a load only on background or refresh calls and
' always reports the filter state, while the search button starts a foreground load.
' ObtieneLiquidacionesViajesAsync reads the search text and runs ObtieneLiquidacionesViajes,
' either on a worker task or directly behind a splash screen. It then binds the result to the grid
' and to DataContext. Queries use the bd context that ObtieneBD creates, and ObtienePermisos also
' reads it.
Imports System.Windows
Imports System.Linq.Dynamic
Imports DevExpress.Xpf.Grid
Imports tsWPF
Imports tsWPF.Comun
Imports System.Threading.Tasks
Imports DevExpress.Xpf.Core
Imports bdGestionSeltefen

Public Class ucLiquidacionesViajes
    Inherits tsUserControl

    Dim bd As gestionseltefenEntities

    '------------------ AUTOMÁTICO ---------------------------------------’
    Dim _CamposBusquedaNumericos() As String = {"idLiquidacionesViajes"}
    Dim _CamposBusquedaAlfabeticos() As String = {"usuarios.Nombre"}

    Public Sub New()

        ' Llamada necesaria para diseñador.
        InitializeComponent()

    End Sub

    Public Overrides ReadOnly Property idRegistroAplicacionActual As String
        Get
            Return "LiquidacionesViajes"
        End Get
    End Property

    Public Overrides ReadOnly Property DescripcionRegistro As String
        Get
            Return "Liquidaciones Viajes"
        End Get
    End Property

    Public Overrides ReadOnly Property NombreTablaBase As String
        Get
            Return "liquidacionesviajes"
        End Get
    End Property

    Public Overrides Sub EstableceDataContextSecundarios(Optional Background As Boolean = False)

    End Sub

    Public Overrides Sub EstableceTitulo()

        docPanel.Caption = "Liquidaciones de Viajes"

    End Sub

    Public Overrides Sub Cargado()

    End Sub
    Private Sub ucLiquidacionesViajes_Enlazar(Celda As DevExpress.Xpf.Grid.EditGridCellData, Defecto As Boolean) Handles MyBase.Enlazar

        ' Opens the first selected row, whatever cell was clicked.
        Dim idLiquidacion As Integer = CType(gc.SelectedItems(0), liquidacionesviajes).idLiquidacionesViajes
        FuncionesDinamicas.AbrirAp(New ucLiquidacionViajes(idLiquidacion), "")

    End Sub
    Public Overrides Function EstableceDCPrincipal(Optional Background As Boolean = False, Optional FuerzaNuevo As Boolean = False, Optional Refrescar As Boolean = False) As EstadosAplicacion

        ' Calls that are neither background nor refresh leave the grid as it is and only report
        ' the filter state.
        If Background Or Refrescar Then
            ObtieneLiquidacionesViajesAsync(Background)
        End If

        Return EstadosAplicacion.Filtro

    End Function

    Public Overrides Function ObtieneBD() As Object

        bd = bdGestionSeltefen.gestionseltefenEntities.NuevoContexto

        Return bd

    End Function
    Public Overrides Function ObtienePermisos() As tsWPF.Permisos
        ObtienePermisos = bdGestionSeltefen.Utilidades.ObtienePermisos(bd, "AP.ADMINISTRATIVOS", bdGestionSeltefen.Utilidades.dsc.idUsuario)
    End Function
    Function ObtieneLiquidacionesViajes(BackGround As Boolean, TextoBusqueda As String) As List(Of bdGestionSeltefen.liquidacionesviajes)

        Dim intento As Integer = 0
        Do
            Try

                ' One-element parameter array passed with the generated expression to the dynamic
                ' Where.
                Dim dparams(0) As Object


                '--------------- AUTOMÁTICO -----------------
                If TextoBusqueda <> "" Then
                    ' Builds a dynamic LINQ predicate from the text over the numeric and
                    ' alphabetic fields, joined with "and". Blank text skips this and loads every
                    ' settlement.
                    Dim expresion = tsWPF.Utilidades.Varias.GeneraExpresionBusqueda(TextoBusqueda, _CamposBusquedaNumericos, _CamposBusquedaAlfabeticos, Nothing, Nothing, "and")
                    ObtieneLiquidacionesViajes = bd.liquidacionesviajes.Where(expresion, dparams).ToList
                Else
                    ObtieneLiquidacionesViajes = bd.liquidacionesviajes.ToList
                End If

                Exit Do

            Catch wexcp As Exception
                ' Foreground failures are rethrown at once. Background failures retry, and the
                ' fourth failure in a row raises the error, so at most four attempts are made. The
                ' rethrow keeps the message and nests the original exception.
                If Not BackGround Then
                    Throw New Exception(wexcp.Message, wexcp)
                Else
                    intento = intento + 1
                    If intento > 3 Then
                        Throw New Exception(wexcp.Message, wexcp)
                    End If
                End If

            End Try
        Loop

    End Function
    Private Sub BtBuscar_Click(sender As Object, e As RoutedEventArgs)

        ObtieneLiquidacionesViajesAsync(False)

    End Sub
    Private Sub ucLiquidacionesViajes_BotonNuevoPulsado() Handles MyBase.BotonNuevoPulsado
        FuncionesDinamicas.AbrirAp(New ucLiquidacionViajes(Nothing), "")
    End Sub

    Public Async Sub ObtieneLiquidacionesViajesAsync(Background As Boolean)

        Try
            Dim liquidaciones As New List(Of bdGestionSeltefen.liquidacionesviajes)
            ' Read here on the UI thread, before any work moves to Task.Run.
            Dim textoBusqueda As String = teBusqueda.Text.Trim

            If Background Then
                ' Background loads disable the container while the query runs off the UI thread;
                ' the Finally block re-enables it.
                ContenedorAplicacion.IsEnabled = False
                Await Task.Run(Sub() liquidaciones = ObtieneLiquidacionesViajes(Background, textoBusqueda))
            Else
                ' Foreground loads run on the UI thread behind a splash screen, reusing one that
                ' is already open.
                If Not DXSplashScreen.IsActive Then DXSplashScreen.Show(Of SplashScreenJalberen)(WindowStartupLocation.CenterScreen, Nothing, SplashScreenClosingMode.Default)
                DXSplashScreen.SetState("Buscando Liquidaciones Viajes ...")
                liquidaciones = ObtieneLiquidacionesViajes(Background, textoBusqueda)
            End If

            gc.ItemsSource = liquidaciones
            DataContext = liquidaciones

        Catch ex As Exception
            ' Errors are shown to the user rather than propagated, since an Async Sub has no
            ' caller that can await it.
            If DXSplashScreen.IsActive Then DXSplashScreen.Close()
            DXMessageBox.Show(ex.Message, "Error")
        Finally
            ' Runs on both paths, so the container is never left disabled and the splash screen is
            ' closed after success too.
            ContenedorAplicacion.IsEnabled = True
            If DXSplashScreen.IsActive Then DXSplashScreen.Close()
        End Try

    End Sub
End Class
