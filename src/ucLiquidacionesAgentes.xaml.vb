' Lists agent settlements from the vf_liquidacionesagentesverifactu view in a grid, in one of two
' modes fixed at construction: a normal mode with a text search, or an error mode that shows only
' rows whose Estado is 3. EstableceDCPrincipal starts ObtieneLiquidacionesAgentesAsync, which
' reads the search text and calls ObtieneLiquidacionesAgentes, either on a worker thread or on the
' UI thread behind a splash screen. It then binds the result to both the grid and the DataContext.
' Every query reads the bd field, which only ObtieneBD assigns, so ObtieneBD must run before any
' load. Binding a row opens its detail control, and action 1 opens a dialog that can refresh the
' list.
Imports System.Windows
Imports System.Linq.Dynamic

Public Class ucLiquidacionesAgentes
    Inherits tsWPF.tsUserControl
    Dim bd As bdGestionSeltefen.gestionseltefenEntities
    ''' <summary>
    ''' These field lists are passed to GeneraExpresionBusqueda, which splits the fields into
    ''' numeric and alphabetic ones when it builds the search filter.
    ''' </summary>
    Private _CamposBusquedaNumericos() As String = {"idLiquidacionAgente"}
    Private _CamposBusquedaAlfabeticos() As String = {"Agente", "NumeroFactura"}
    ''' <summary>
    ''' Holds the constructor's Boolean, which picks the title, the query and whether loading starts
    ''' without a search.
    ''' </summary>
    Private _ErroresVerifactu

    Public Sub New(ByVal ErroresVerifactu As Boolean)
        InitializeComponent()
        _ErroresVerifactu = ErroresVerifactu
        If Not ErroresVerifactu Then
            ' The search box is hidden in the XAML and shown only when this constructor gets False.
            BusquedaRapida.Visibility = Visibility.Visible
        End If
    End Sub

    ''' <summary>
    ''' The parameterless constructor opens the control in normal mode, with the search box shown.
    ''' </summary>
    Public Sub New()
        Me.New(False)
    End Sub

    Public Overrides ReadOnly Property idRegistroAplicacionActual() As String
        Get
            Return "LiquidacionesAgentes"
        End Get
    End Property

    Public Overrides ReadOnly Property DescripcionRegistro() As String
        Get
            Return "Liquidaciones Agentes"
        End Get
    End Property

    Public Overrides ReadOnly Property NombreTablaBase() As String
        Get
            Return "vf_liquidacionesagentesverifactu"
        End Get
    End Property

    Public Overrides Sub EstableceDataContextSecundarios(Optional Background As Boolean = False)
    End Sub

    Public Overrides Sub EstableceTitulo()
        If _ErroresVerifactu Then
            docpanel.Caption = "Liquidaciones Agentes con Errores Verifactu"
        Else
            docpanel.Caption = "Liquidaciones Agentes"
        End If
    End Sub

    Public Overrides Sub Cargado()
    End Sub

    Public Overrides Function EstableceDCPrincipal(Optional Background As Boolean = False, Optional FuerzaNuevo As Boolean = False, Optional Refrescar As Boolean = False) As tsWPF.Comun.EstadosAplicacion
        ' Error mode always loads here. In normal mode, a call with Background=False and
        ' Refrescar=False loads nothing, so the grid stays empty until the search button is
        ' pressed.
        If Background Or Refrescar Or _ErroresVerifactu Then
            ObtieneLiquidacionesAgentesAsync(bd, Background)
        End If

        ' The action list is built only when ItemsSource is still Nothing, so later calls keep the
        ' existing list, and the first action is preselected.
        If ContenedorAplicacion.cbAcciones.ItemsSource Is Nothing Then
            Dim LstAcciones As New List(Of tsWPF.Accion)
            LstAcciones.Add(New tsWPF.Accion With {.idAccion = 1, .Descripcion = "GENERA NUEVA LIQUIDACIÓN POR OBJETIVOS"})
            ContenedorAplicacion.cbAcciones.ItemsSource = LstAcciones
            ContenedorAplicacion.beAcciones.EditValue = LstAcciones.First.idAccion
        End If
        Return tsWPF.Comun.EstadosAplicacion.PreparadoSinCambios
    End Function


    Public Overrides Function ObtieneBD() As Object
        bd = bdGestionSeltefen.gestionseltefenEntities.NuevoContexto(False, False, True, Nothing, True, Nothing)
        Return bd
    End Function

    Public Overrides Function ObtienePermisos() As tsWPF.Permisos
        Dim p As tsWPF.Permisos = bdGestionSeltefen.Utilidades.ObtienePermisos(bd, "AP.CONTABILIDAD", bdGestionSeltefen.Utilidades.dsc.idUsuario)  'Obtenemos los permisos del perfil 
        ' New records are turned off whatever the profile grants.
        p.Nuevos = False
        Return p
    End Function

    Public Function ObtieneLiquidacionesAgentes(ByRef DataContext As Object, ByVal BackGround As Boolean, TextoBusqueda As String) As List(Of bdGestionSeltefen.vf_liquidacionesagentesverifactu)
        Dim iMaxVeces As Integer = 0
        Dim resultado As List(Of bdGestionSeltefen.vf_liquidacionesagentesverifactu) = New List(Of bdGestionSeltefen.vf_liquidacionesagentesverifactu)
        ' Retries on any exception: after the fourth failed attempt the loop gives up and the
        ' exception is passed on to the caller.
        Do
            Try
                Dim params As Object() = New Object(0) {}
                ' Error mode ignores TextoBusqueda, and the HasValue check leaves out rows whose
                ' Estado is null.
                If _ErroresVerifactu Then
                    Dim iEstado As Integer = 3
                    resultado = (From x In bd.vf_liquidacionesagentesverifactu Where x.Estado.HasValue AndAlso x.Estado = iEstado Order By x.idLiquidacionAgente Descending).ToList
                Else
                    If TextoBusqueda <> "" Then
                        ' Non-empty text becomes a Dynamic LINQ expression whose terms are joined
                        ' with "and". params is a one-element array holding Nothing, passed along
                        ' as the expression's parameters.
                        Dim ExpresionBusqueda As String = tsWPF.Utilidades.Varias.GeneraExpresionBusqueda(TextoBusqueda, _CamposBusquedaNumericos, _CamposBusquedaAlfabeticos, Nothing, Nothing, "and")
                        resultado = (From x In bd.vf_liquidacionesagentesverifactu.Where(ExpresionBusqueda, params) Order By x.idLiquidacionAgente Descending).ToList
                    Else
                        ' Every branch orders by idLiquidacionAgente descending, so the highest id
                        ' comes first.
                        resultado = (From x In bd.vf_liquidacionesagentesverifactu Order By x.idLiquidacionAgente Descending).ToList
                    End If
                End If
            Catch ex As Exception
                iMaxVeces = iMaxVeces + 1
                If iMaxVeces > 3 Then
                    Throw
                    Exit Do
                End If
                Continue Do
            End Try
            Exit Do
        Loop
        Return resultado
    End Function

    Private Sub ucLiquidacionesAgentes_Enlazar(Celda As DevExpress.Xpf.Grid.EditGridCellData, Defecto As Boolean) Handles Me.Enlazar
        ' Opens the detail control for the first selected row, identified by its
        ' idLiquidacionAgente.
        Dim idLiquidacionAgente = CType(gc.SelectedItems(0), bdGestionSeltefen.vf_liquidacionesagentesverifactu).idLiquidacionAgente
        FuncionesDinamicas.AbrirAp(New ucLiquidacionAgentes(idLiquidacionAgente), "")
    End Sub

    Private Sub BtBuscar_Click(sender As Object, e As RoutedEventArgs)
        ' The search button always takes the foreground path, so the splash screen is shown.
        ObtieneLiquidacionesAgentesAsync(bd, False)
    End Sub

    Public Async Sub ObtieneLiquidacionesAgentesAsync(bd As bdGestionSeltefen.gestionseltefenEntities, Background As Boolean)
        Try
            Dim lLiquidacionesAgentes As New List(Of bdGestionSeltefen.vf_liquidacionesagentesverifactu)
            ' The text is read here, on the UI thread, before any Task.Run, because a worker
            ' thread cannot touch WPF controls.
            Dim TextoBusqueda As String = teBusqueda.Text.Trim

            If Background Then
                ' The container is disabled while the query runs on a worker thread, and the
                ' Finally block enables it again.
                ContenedorAplicacion.IsEnabled = False
                Await System.Threading.Tasks.Task.Run(Sub() lLiquidacionesAgentes = ObtieneLiquidacionesAgentes(bd, Background, TextoBusqueda))
            Else
                ' In the foreground path the query runs on the UI thread, so the splash screen
                ' shows its state text. A new splash screen is opened only if none is active.
                If Not DevExpress.Xpf.Core.DXSplashScreen.IsActive Then
                    DevExpress.Xpf.Core.DXSplashScreen.Show(Of tsWPF.SplashScreenJalberen)(System.Windows.WindowStartupLocation.CenterScreen, Nothing, DevExpress.Xpf.Core.SplashScreenClosingMode.Default)
                End If
                DevExpress.Xpf.Core.DXSplashScreen.SetState("Buscando Liquidaciones Agentes ...")
                lLiquidacionesAgentes = ObtieneLiquidacionesAgentes(bd, Background, TextoBusqueda)
            End If

            ' The grid and the DataContext receive the same list instance.
            gc.ItemsSource = lLiquidacionesAgentes
            DataContext = lLiquidacionesAgentes

        Catch ex As Exception
            ' The splash screen is closed before the error message is shown. Finally closes it too
            ' if it is still active.
            If DevExpress.Xpf.Core.DXSplashScreen.IsActive Then
                DevExpress.Xpf.Core.DXSplashScreen.Close()
            End If
            DevExpress.Xpf.Core.DXMessageBox.Show(ex.Message, "Error")
        Finally
            ' This runs on every path, including the foreground one where the container was never
            ' disabled.
            ContenedorAplicacion.IsEnabled = True
            If DevExpress.Xpf.Core.DXSplashScreen.IsActive Then
                DevExpress.Xpf.Core.DXSplashScreen.Close()
            End If
        End Try

    End Sub

    Private Sub ucLiquidacionesAgentes_EjecutarAccion(sender As Object, e As DevExpress.Xpf.Bars.ItemClickEventArgs, idAccion As Integer) Handles Me.EjecutarAccion
        Select Case idAccion
            Case 1
                Dim dxw As New dxwNuevaLiqAgObj
                ' ShowDialog returns a nullable Boolean, so the list is refreshed only on True,
                ' and False or Nothing leaves it as it is.
                If dxw.ShowDialog Then
                    RefrescaUC(False, False)
                End If
        End Select
    End Sub

End Class
