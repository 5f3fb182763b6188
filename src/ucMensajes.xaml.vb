' Lists sent messages in a grid, filtered by a date range and free search text. Cargado sets the
' default dates and builds the grid columns from the mensajes type. The search button or a refresh
' request calls ObtieneMensajesAsync, which reads the editors and passes their values to
' ObtieneMensajes. ObtieneMensajes queries the shared bd context, which ObtieneBD must create
' first. The Enlazar handler opens the receipt linked to the current row.
Imports System.Linq.Dynamic
Imports System.Windows
Imports DevExpress.Xpf.Core

Public Class ucMensajes
    Inherits tsWPF.tsUserControl

    Private bd As bdGestionSeltefen.gestionseltefenEntities

    ''' <summary>
    ''' Text columns that GeneraExpresionBusqueda combines with the search text into a dynamic Where
    ''' expression, joined by "and".
    ''' </summary>
    Private _CamposBusquedaAlfabeticos As String() = {"Destinatario", "Mensaje", "RespuestaServicio"}
    Private _CamposBusquedaNumericos As String() = {""}

    Public Overrides ReadOnly Property idRegistroAplicacionActual As String

        Get
            Return "Mensajes"
        End Get
    End Property

    Public Overrides ReadOnly Property DescripcionRegistro As String
        Get
            Return "Mensajes"
        End Get
    End Property

    Public Overrides ReadOnly Property NombreTablaBase As String
        Get
            Return "mensajes"
        End Get
    End Property



#Region "Funciones Generales"

    Public Overrides Sub EstableceDataContextSecundarios(Optional Background As Boolean = False)


    End Sub

    Public Overrides Sub EstableceTitulo()
        docpanel.Caption = "Mensajes"
    End Sub


    Public Overrides Sub Cargado()


        ' The default range is the last month up to today: on 15 March the start is 15 February
        ' and the end is 15 March.
        teFechaInicio.EditValue = Now.Date.AddMonths(-1)
        teFechaFin.EditValue = Now.Date

        Dim tp = GetType(bdGestionSeltefen.mensajes)

        tsWPF.modExtensiones.AgregaTodosCampos(gc, tp, False, True)
        HabilitarRefresco = True

    End Sub

    ''' <summary>
    ''' Each filter is applied only when given. FechaFin is an exclusive upper bound. Results are
    ''' ordered newest first, and messages sent at the same moment are ordered by higher idMensaje
    ''' first.
    ''' </summary>
    Public Function ObtieneMensajes(FechaInicio As Date?, FechaFin As Date?, TextoBusqueda As String) As List(Of bdGestionSeltefen.mensajes)

        Dim Registros As List(Of bdGestionSeltefen.mensajes) = Nothing
        Dim Intenta As Integer = 0

' A failed query is retried until four attempts have failed, and then the exception is passed on
' to the caller, whose error box shows it.
Reintenta:


        Try
            Dim Cm As IQueryable(Of bdGestionSeltefen.mensajes) = Nothing

            If TextoBusqueda <> "" Then
                Dim Params(0) As Object

                Dim Exp As String = tsWPF.Utilidades.Varias.GeneraExpresionBusqueda(TextoBusqueda, _CamposBusquedaNumericos, _CamposBusquedaAlfabeticos, Nothing, Nothing, "and")
                Cm = bd.mensajes.Where(Exp, Params)

            Else
                Cm = bd.mensajes.AsQueryable()
            End If

            If FechaInicio.HasValue Then
                Cm = Cm.Where(Function(x) CType((x.FechaEnvio >= FechaInicio), Boolean))
            End If

            If FechaFin.HasValue Then

                ' The caller passes the chosen end date plus one day. An end date of 10 March
                ' gives 11 March 00:00, so messages sent up to the end of 10 March are kept.
                Cm = Cm.Where(Function(x) CType((x.FechaEnvio < FechaFin.Value), Boolean))
            End If


            ' ToList runs the query here, inside the Try, so database errors reach the retry
            ' logic.
            Registros = Cm.OrderByDescending(Function(x) x.FechaEnvio).ThenByDescending(Function(x) x.idMensaje).ToList

        Catch ex As Exception

            Intenta = Intenta + 1
            If Intenta > 3 Then
                Throw
            Else
                GoTo Reintenta

            End If


        End Try

        Return Registros

    End Function

    Public Overrides Function EstableceDCPrincipal(Optional Background As Boolean = False, Optional FuerzaNuevo As Boolean = False, Optional Refrescar As Boolean = False) As tsWPF.Comun.EstadosAplicacion

        ' Data is loaded on an explicit refresh, or in the background only once the grid already
        ' has data. The call is not awaited, and the method returns Vacio in every case.
        If (Background AndAlso gc.ItemsSource IsNot Nothing) Or Refrescar Then
            ObtieneMensajesAsync(bd, Background)
        End If

        Return tsWPF.Comun.EstadosAplicacion.Vacio

    End Function

    Public Overrides Function ObtieneBD() As Object

        ' The new context is kept in bd, which ObtieneMensajes and ObtienePermisos both read.
        bd = bdGestionSeltefen.gestionseltefenEntities.NuevoContexto(False, False, True, Nothing, True, Nothing)
        Return bd

    End Function

    Public Overrides Function ObtienePermisos() As tsWPF.Permisos

        Dim prm = bdGestionSeltefen.Utilidades.ObtienePermisos(bd, "AP.SEG-CONTABILIDAD", bdGestionSeltefen.Utilidades.dsc.idUsuario)
        ' Deleting and adding are turned off whatever the stored permissions grant.
        prm.Eliminar = False
        prm.Nuevos = False

        Return prm

    End Function

#End Region


    Private Sub ucMensajes_Enlazar(Celda As DevExpress.Xpf.Grid.EditGridCellData, Defecto As Boolean) Handles MyBase.Enlazar

        Dim idMensaje As Integer = gc.CurrentItem.idMensaje

        Dim idAplicacion As Integer = gc.CurrentItem.idAplicacion
        Dim Aplicacion As String = gc.CurrentItem.Aplicacion

        ' The comparison ignores case. Only "recibos" opens anything, a receipt with idAplicacion.
        ' Other values do nothing.
        Select Case Aplicacion.ToLower

            Case "recibos"
                AbrirAp(New ucRecibo(idAplicacion, Nothing, Nothing), "")

        End Select

    End Sub



    Private Sub BtBuscar_Click(sender As Object, e As Windows.RoutedEventArgs)
        ObtieneMensajesAsync(bd, False)
    End Sub

    Public Async Sub ObtieneMensajesAsync(ByVal bd As bdGestionSeltefen.gestionseltefenEntities, ByVal Background As Boolean)

        Try
            Dim Registros As List(Of bdGestionSeltefen.mensajes) = New List(Of bdGestionSeltefen.mensajes)
            Dim FechaInicio As Date? = Nothing
            Dim FechaFin As Date? = Nothing

            If teFechaInicio.EditValue IsNot Nothing Then FechaInicio = CType(teFechaInicio.EditValue, Date?)
            If teFechaFin.EditValue IsNot Nothing Then
                FechaFin = CType(teFechaFin.EditValue, Date?)
                FechaFin = FechaFin.Value.AddDays(1)
            End If
            Dim TextoBusqueda As String = teBusqueda.Text.Trim

            ' The background path disables the container and runs the query on a thread-pool task.
            ' The other path queries on the calling thread behind a splash screen.
            If Background Then
                ContenedorAplicacion.IsEnabled = False
                Await Task.Run(Sub() Registros = ObtieneMensajes(FechaInicio, FechaFin, TextoBusqueda))

            Else
                If Not DXSplashScreen.IsActive Then
                    DXSplashScreen.Show(Of tsWPF.SplashScreenJalberen)(WindowStartupLocation.CenterScreen, Nothing, SplashScreenClosingMode.Default)
                End If
                DXSplashScreen.SetState("Buscando Mensajes ...")
                Registros = ObtieneMensajes(FechaInicio, FechaFin, TextoBusqueda)
            End If

            ' The grid source and the DataContext receive the same list.
            gc.ItemsSource = Registros
            DataContext = Registros

        Catch ex As Exception
            ' The splash screen is closed before the error box is shown, so the box is not left
            ' behind it.
            If DXSplashScreen.IsActive Then
                DXSplashScreen.Close()
            End If
            DXMessageBox.Show(ex.Message, "Error")

        Finally


            ' Runs on every path, so the container is enabled again even when the query fails. On
            ' the foreground path it was never disabled.
            ContenedorAplicacion.IsEnabled = True

            If DXSplashScreen.IsActive Then
                DXSplashScreen.Close()
            End If

        End Try

    End Sub

    Private Sub ucMensajes_Loaded(sender As Object, e As Windows.RoutedEventArgs) Handles Me.Loaded

        teBusqueda.SelectAll()
        HabilitarRefresco = True

    End Sub

    Private Sub ApLineas_EjecutarAccion(sender As Object, e As DevExpress.Xpf.Bars.ItemClickEventArgs, idAccion As Integer) Handles Me.EjecutarAccion

    End Sub


End Class
