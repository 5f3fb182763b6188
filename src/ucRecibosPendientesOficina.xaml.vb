' Lists receipts billed within a date range chosen by the user that are still pending, in a grid
' where they cannot be edited or deleted. Cargado builds the grid columns from the view type. The
' search button or a refresh calls ObtieneRecibosAsync, which reads the two date editors and runs
' ObtieneRecibos either on a background task or on the UI thread behind a splash screen.
' ObtieneRecibos first filters in the database, then refines the results in memory. The shared bd
' context is assigned only in ObtieneBD, so the permission lookup and the queries depend on it
' having run first.
Imports System.Windows
Imports DevExpress.Xpf.Core
Imports DevExpress.Xpf.Docking
Imports DevExpress.Xpf.Grid
Imports bdGestionSeltefen
Imports tsWPF

Public Class ucRecibosPendientesOficina
    Inherits tsUserControl
    Public Overrides ReadOnly Property idRegistroAplicacionActual() As String
        Get
            Return "ListadoRecibosPendientesOficina"
        End Get
    End Property
    Public Overrides ReadOnly Property DescripcionRegistro() As String
        Get
            Return "Recibos"
        End Get
    End Property
    ''' <summary>
    ''' Entity context created by ObtieneBD and read by ObtienePermisos, ObtieneRecibos and the
    ''' search button.
    ''' </summary>
    Private bd As gestionseltefenEntities
    Private ReadOnly Property IAplicacion_NombreTablaBase As String
        Get
            Return "recibos"
        End Get
    End Property
    Public Overrides ReadOnly Property NombreTablaBase As String
        Get
            Return "recibos"
        End Get
    End Property
    Public Overrides Sub EstableceDataContextSecundarios(Optional Background As Boolean = False)

    End Sub
    Public Overrides Sub EstableceTitulo()
        docpanel.Caption = "Listado Recibos Pendientes en Oficina"
    End Sub
    ''' <summary>
    ''' Adds every property of vf_recibosextendidos_lc as a column of gc, then turns on refresh and
    ''' makes gc the selection grid.
    ''' </summary>
    Public Overrides Sub Cargado()
        modExtensiones.AgregaTodosCampos(gc, GetType(vf_recibosextendidos_lc), False, True)

        HabilitarRefresco = True
        GridSeleccion = gc
    End Sub

    Private Sub Nuevo() Handles Me.BotonNuevoPulsado

        AbrirAp(New ucRecibo(Nothing, Nothing, Nothing), "")

    End Sub

    ''' <summary>
    ''' Loads data only when Refrescar is set, or when a background refresh finds the grid already
    ''' filled. A first foreground call leaves the grid empty until Buscar is pressed.
    ''' ObtieneRecibosAsync is not awaited, so this returns EnModoEdicion before a background load
    ''' finishes.
    ''' </summary>
    Public Overrides Function EstableceDCPrincipal(Optional Background As Boolean = False, Optional FuerzaNuevo As Boolean = False, Optional Refrescar As Boolean = False) As Comun.EstadosAplicacion
        Try
            If (Background AndAlso gc.ItemsSource IsNot Nothing) Or Refrescar Then
                ObtieneRecibosAsync(bd, Background)
            End If

        Catch ex As Exception
            ErrorNoControladoAp(Me, ex)
            If DXSplashScreen.IsActive Then DXSplashScreen.Close()
            DXMessageBox.Show(ex.Message, "Error")
        End Try

        Return Comun.EstadosAplicacion.EnModoEdicion
    End Function
    Public Overrides Function ObtieneBD() As Object
        bd = bdGestionSeltefen.gestionseltefenEntities.NuevoContexto(False, False, True, Nothing, True, Nothing)
        Return bd
    End Function

    Public Overrides Function ObtienePermisos() As tsWPF.Permisos
        ' Reads the user's permissions on "AP.SEG-GENERALES" and then always clears Modificar and
        ' Eliminar.
        Dim p = Utilidades.ObtienePermisos(bd, "AP.SEG-GENERALES", Utilidades.dsc.idUsuario)
        p.Modificar = False
        p.Eliminar = False
        Return p
    End Function

    Public Sub New()

        ' Llamada necesaria para el diseñador
        InitializeComponent()

    End Sub
    ''' <summary>
    ''' Uses gc.CurrentItem as the clicked row and matches the lowercased field name. A receipt code
    ''' opens that receipt by idRecibo, a policy number opens the policy, and any other column does
    ''' nothing.
    ''' </summary>
    Private Sub ap_Enlazar(Celda As EditGridCellData, Defecto As Boolean) Handles Me.Enlazar
        Dim recibo As vf_recibosextendidos_lc = gc.CurrentItem
        Dim s = Celda.Column.FieldName.ToLower

        Select Case s
            Case "codigorecibo"
#Region "xxx"

                Dim idRecib As Integer
                idRecib = recibo.idRecibo
                Dim Formulario As New ucRecibo(Nothing, Nothing, Nothing)
                AbrirAp(New ucRecibo(idRecib, Nothing, Nothing), "")
#End Region
            Case "numeropoliza"
                Dim idPoliz = recibo.idPoliza
                AbrirAp(New ucPolizaSG(idPoliz, Nothing, Nothing), "")
        End Select
    End Sub
    Private _CamposBusquedaAlfabeticos() As String = {"Tomador", "NumeroPoliza", "Matricula", "NumeroRecibo", "CodigoRecibo"}

    Public Function ObtieneRecibos(ByRef Background As Boolean, FechaInicio As Date, FechaFin As Date) As List(Of vf_recibosextendidos_lc)

        ' Each First() throws if its enumeration code is missing. These lookups sit outside the
        ' retry loop, so such a failure is never retried.
        Dim idCausaBajaFallecimiento As Integer = (From x In bd.enumeraciones Where x.Codigo = "CABA.SUST").First.idEnumeracion
        Dim idTipoPagoCia As Integer = (From x In bd.enumeraciones Where x.Codigo = "TIPP.CIA").First.idEnumeracion
        Dim idTipoPagoFraccionado As Integer = (From x In bd.enumeraciones Where x.Codigo = "TIPP.FAE").First.idEnumeracion
        Dim idTipoPagoDM As Integer = (From x In bd.enumeraciones Where x.Codigo = "TIPP.BA").First.idEnumeracion
        Dim idTipoPagoBA As Integer = (From x In bd.enumeraciones Where x.Codigo = "TIPP.BA").First.idEnumeracion

        Dim Reintentos As Integer = 0

        While True
            Try
                ' Database-side filter. The billing date must fall inclusively inside the range,
                ' and the receipt must be unsettled with the company by FechaFin. Its drop cause
                ' must not be the CABA.SUST one, and its payment type must be neither TIPP.FAE nor
                ' TIPP.CIA. For a range of 1–31 January, a receipt billed on 10 January and
                ' settled on 5 February passes.
                Dim wRecibos = bd.vf_recibosextendidos_lc.Where(Function(x) x.FechaFacturacion.HasValue AndAlso x.FechaFacturacion >= FechaInicio And x.FechaFacturacion <= FechaFin _
                                AndAlso (x.FechaLiquidacionCia.HasValue = False OrElse x.FechaLiquidacionCia.Value > FechaFin) _
                                AndAlso (x.idCausaBaja.HasValue = False OrElse x.idCausaBaja.Value <> idCausaBajaFallecimiento) _
                                AndAlso x.idTipoPago <> idTipoPagoFraccionado _
                                AndAlso x.idTipoPago <> idTipoPagoCia).ToList

                Dim wRecibos2 As New List(Of vf_recibosextendidos_lc)
                'Seleccionamos recibos no remesados o remesados y devueltos del banco
                For Each x In wRecibos
                    ' In-memory pass. A receipt of the two direct-debit types stays if it was
                    ' never remitted, or if the bank returned it inside the range. Any other
                    ' receipt is dropped only when paid in [FechaInicio, FechaFin). A payment
                    ' dated exactly FechaFin therefore keeps it listed.
                    Dim pasa As Boolean = True
                    Dim esDeDomiciliacion = (x.idTipoPago = idTipoPagoDM OrElse x.idTipoPago = idTipoPagoBA)
                    If esDeDomiciliacion Then
                        pasa = x.FechaRemesa Is Nothing OrElse x.FechaDevolucionBanco IsNot Nothing
                        If pasa = True AndAlso x.FechaDevolucionBanco IsNot Nothing Then
                            If Not (x.FechaDevolucionBanco >= FechaInicio And x.FechaDevolucionBanco <= FechaFin) Then pasa = False
                        End If
                    Else
                        If x.FechaPago IsNot Nothing Then
                            If x.FechaPago >= FechaInicio AndAlso x.FechaPago < FechaFin Then pasa = False
                        End If
                    End If
                    If pasa Then wRecibos2.Add(x)
                Next

                ObtieneRecibos = wRecibos2

                Exit While
            Catch ex As Exception
                ' A foreground call rethrows at once. A background call repeats the whole query
                ' without delay and throws on the fourth failure.
                If Background = False Then
                    Throw New Exception(ex.Message, ex)
                Else
                    Reintentos += 1
                    If Reintentos > 3 Then
                        Throw New Exception(ex.Message, ex)
                    End If
                End If
            End Try

        End While
    End Function

    ''' <summary>
    ''' Async Sub, so callers cannot await it. If either date is empty, Exit Try shows the message
    ''' and skips the load, but the Finally block still runs. The bd parameter is not passed on,
    ''' because ObtieneRecibos reads the field.
    ''' </summary>
    Public Async Sub ObtieneRecibosAsync(bd As bdGestionSeltefen.gestionseltefenEntities, Background As Boolean)
        Try
            Dim wRecibos As New List(Of vf_recibosextendidos_lc)
            Dim FechaInicio As Date? = Nothing
            Dim FechaFin As Date? = Nothing
            If teFechaInicio.EditValue IsNot Nothing Then FechaInicio = CType(teFechaInicio.EditValue, Date?)
            If teFechaFin.EditValue IsNot Nothing Then FechaFin = CType(teFechaFin.EditValue, Date?)
            If Not FechaInicio.HasValue Or Not FechaFin.HasValue Then
                DXMessageBox.Show("Las fechas de inicio y fin son obligatorias")
                Exit Try
            End If

            ' The background path disables the container and queries on the thread pool. The
            ' foreground path shows the splash screen and blocks the UI thread.
            If Background Then
                ContenedorAplicacion.IsEnabled = False
                Await Task.Run(Sub() wRecibos = ObtieneRecibos(Background, FechaInicio.Value, FechaFin.Value))
            Else
                If Not DXSplashScreen.IsActive Then DXSplashScreen.Show(Of SplashScreenJalberen)(WindowStartupLocation.CenterScreen, Nothing, SplashScreenClosingMode.Default)
                DXSplashScreen.SetState("Buscando Recibos ...")
                wRecibos = ObtieneRecibos(Background, FechaInicio.Value, FechaFin.Value)
            End If

            ' The grid and the DataContext share the same list instance.
            gc.ItemsSource = wRecibos
            DataContext = wRecibos
        Catch ex As Exception
            ErrorNoControladoAp(Me, ex)
            If DXSplashScreen.IsActive Then DXSplashScreen.Close()
            DXMessageBox.Show(ex.Message, "Error")
        Finally
            ' Runs on every path, including the foreground one, which never disabled the
            ' container.
            ContenedorAplicacion.IsEnabled = True
            If DXSplashScreen.IsActive Then DXSplashScreen.Close()
        End Try
    End Sub

    ''' <summary>
    ''' A manual search always takes the foreground path with the splash screen.
    ''' </summary>
    Private Sub BtBuscar_Click(sender As Object, e As RoutedEventArgs)
        ObtieneRecibosAsync(bd, False)
    End Sub
End Class
