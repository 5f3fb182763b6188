' Shows a newest-first list of company settlements from the vf_liquidacionesciasextendidas view,
' filtered by an optional date range and search text. EstableceDCPrincipal and the search button
' both lead to ObtieneLiquidacionesCompaniasAsync. It reads the filter controls, runs
' ObtieneLiquidacionesCompanias on a background task or under a splash screen, and binds the
' result to the grid and DataContext. The bd field is only assigned in ObtieneBD, so that must run
' before any query or permission check.
Imports System.Linq.Dynamic
Imports bdGestionSeltefen
Imports DevExpress.Xpf.Core

Public Class ucLiquidacionesCompannias
    Private bd As gestionseltefenEntities
    Private _CamposBusquedaNumericos As String()
    Public Overrides ReadOnly Property idRegistroAplicacionActual As String
        Get
            Return "LiquidacionesComapannias"
        End Get
    End Property
    Public Overrides ReadOnly Property DescripcionRegistro As String
        Get
            Return "Liquidaciones Compañias"
        End Get
    End Property
    Public Overrides ReadOnly Property NombreTablaBase As String
        Get
            Return "liquidacionescompanias"
        End Get
    End Property

    Public Overrides Sub EstableceDataContextSecundarios(Optional Background As Boolean = False)
    End Sub

    Public Overrides Sub EstableceTitulo()
        docpanel.Caption = "Liquidaciones Compañias"
    End Sub

    Public Overrides Sub Cargado()
    End Sub

    Public Overrides Function EstableceDCPrincipal(Optional Background As Boolean = False, Optional FuerzaNuevo As Boolean = False, Optional Refrescar As Boolean = False) As tsWPF.Comun.EstadosAplicacion
        ' Only a background or refresh call loads data. The async call is not awaited, so OK is
        ' returned before the list arrives.
        If Background Or Refrescar Then
            ObtieneLiquidacionesCompaniasAsync(bd, Background)
        End If
        Return tsWPF.Comun.EstadosAplicacion.OK
    End Function

    Public Overrides Function ObtieneBD() As [Object]
        bd = gestionseltefenEntities.NuevoContexto(False, False, True, Nothing, True, Nothing)
        Return bd
    End Function

    Public Overrides Function ObtienePermisos() As tsWPF.Permisos
        Return bdGestionSeltefen.Utilidades.ObtienePermisos(bd, "AP.CONTABILIDAD", bdGestionSeltefen.Utilidades.dsc.idUsuario)
    End Function

    Function ObtieneLiquidacionesCompanias(BackGround As Boolean, fi As Date?, ff As Date?, TextoBusqueda As String) As List(Of vf_liquidacionesciasextendidas)
        ' The query is deferred. Each filter below is added as an AND clause, and the database is
        ' hit only at ToList.
        Dim x = (From R In bd.vf_liquidacionesciasextendidas Select R)

        ' A null date leaves that end of the range open. Both bounds are inclusive.
        If fi IsNot Nothing Then
            x = x.Where(Function(xx) xx.Fecha >= fi)
        End If
        If ff IsNot Nothing Then
            x = x.Where(Function(xx) xx.Fecha <= ff)
        End If
        Dim Contador As Integer = 0
        ' In the foreground the first failure is rethrown. In the background, failures one to
        ' three retry and the fourth (Contador = 4 > 3) is rethrown, so there are four attempts at
        ' most.
        While True
            Try
                ' A one-element array holding Nothing is passed as the parameter list of the
                ' dynamic Where string.
                Dim args(0) As Object
                ' The caller trims the text, so whitespace-only input skips the search filter.
                If TextoBusqueda <> "" Then
                    Dim expresion As String = tsWPF.Utilidades.Varias.GeneraExpresionBusqueda(TextoBusqueda, _CamposBusquedaNumericos,,,, "and")
                    x = x.Where(expresion, args)
                End If

                ' Ties on Fecha are broken by idliquidacioncia descending, which keeps the row
                ' order stable.
                x = x.OrderByDescending(Function(xx) xx.Fecha).ThenByDescending(Function(xx) xx.idliquidacioncia)
                Exit While
            Catch ex As Exception
                If Not BackGround Then
                    Throw New Exception(ex.Message, ex)
                End If
                Contador += 1
                If Contador > 3 Then
                    Throw New Exception(ex.Message, ex)
                End If
            End Try
        End While
        Return x.ToList
    End Function

    Private Sub BtBuscar_Click(sender As Object, e As RoutedEventArgs)
        ObtieneLiquidacionesCompaniasAsync(bd, False)
    End Sub


    Private Sub ucLiquidacionesCompannias_Enlazar(Celda As DevExpress.Xpf.Grid.EditGridCellData, Defecto As Boolean) Handles MyBase.Enlazar
        ' The id comes from the grid's current row, which is cast to the view type.
        Dim idliquidacioncia As Integer = CType(gc.CurrentItem, vf_liquidacionesciasextendidas).idliquidacioncia

        AbrirAp(New ucLiquidacionCompannias(idliquidacioncia), "")

    End Sub

    Public Async Sub ObtieneLiquidacionesCompaniasAsync(bd As gestionseltefenEntities, Background As Boolean)
        Try
            Dim Lista As New List(Of vf_liquidacionesciasextendidas)
            ' The filter values are captured here so the Task.Run lambda never reads the controls.
            Dim TextoBusqueda As String = teBusqueda.Text.Trim
            Dim fi As Date? = deFechaInicio.EditValue
            Dim ff As Date? = deFechaFin.EditValue
            If Background Then
                ' The background path disables the container instead of showing a splash. Finally
                ' re-enables it on every path.
                ContenedorAplicacion.IsEnabled = False
                Await Task.Run(Sub()
                                   Lista = ObtieneLiquidacionesCompanias(Background, fi, ff, TextoBusqueda)
                               End Sub)
            Else
                ' The foreground path queries on the calling thread and reuses a splash that is
                ' already open.
                If Not DXSplashScreen.IsActive Then DXSplashScreen.Show(Of tsWPF.SplashScreenJalberen)(WindowStartupLocation.CenterScreen, Nothing, SplashScreenClosingMode.Default)
                DXSplashScreen.SetState("Buscando Liquidaciones Compañías ...")
                Lista = ObtieneLiquidacionesCompanias(Background, fi, ff, TextoBusqueda)
            End If
            ' This is reached only on success. After an error the grid keeps its previous data.
            gc.ItemsSource = Lista
            DataContext = Lista
        Catch ex As Exception
            ' The splash is closed first so it cannot cover the error box.
            If DXSplashScreen.IsActive Then DXSplashScreen.Close()
            DXMessageBox.Show(ex.Message, "Error")
        Finally
            ContenedorAplicacion.IsEnabled = True
            If DXSplashScreen.IsActive Then DXSplashScreen.Close()
        End Try
    End Sub
End Class
