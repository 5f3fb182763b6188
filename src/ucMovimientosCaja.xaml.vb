' Lists cash movements from an Entity Framework context in a DevExpress grid, filtered by free
' text, a date range and whether movements that already have a closing movement are shown. The
' base control obtains the context through ObtieneBD, then calls EstableceDCPrincipal, which
' starts ObtienemovimientosAsync on background loads or refreshes; the search button starts it
' directly. ObtienemovimientosAsync reads the filter controls and hands their values to
' ObtieneMovimientosCaja, which builds and runs the query with retries. Grid cell links open
' related detail screens, and the print handler prints the current row as a receipt.
Imports System.ComponentModel
Imports System.Linq.Dynamic
Imports System.Windows
Imports bdGestionSeltefen
Imports DevExpress.Xpf.Bars
Imports DevExpress.Xpf.Core
Imports DevExpress.Xpf.Grid
Imports tsl5
Imports tsl5.Extensiones

Public Class ucMovimientosCaja
    Inherits tsWPF.tsUserControl

    ''' <summary>
    ''' Shared context set by ObtieneBD and used by permissions, searches and printing, so ObtieneBD
    ''' must run before any of them.
    ''' </summary>
    Dim bd As gestionseltefenEntities

    ''' <summary>
    ''' Field names handed to GeneraExpresionBusqueda; the dotted paths in the alphabetic list walk
    ''' navigation properties from movimientoscaja.
    ''' </summary>
    Dim _CamposBusquedaNumericos As String() = {"idAlbaranEntrega", "idMovimiento", "Importe"}
    Dim _CamposBusquedaAlfabeticos As String() = {"facturas.entidades.RazonSocial", "facturas.entidades.CIF", "facturasrecibidas.entidades.RazonSocial", "facturasrecibidas.entidades.CIF", "facturasrecibidas.NumeroFactura"}

#Region "Eventos y carga"

    Public Sub New()

        InitializeComponent()
    End Sub

    ''' <summary>
    ''' The screen only lists records, so saving and the state selector are hidden. The default
    ''' range ends today and starts 30 days earlier.
    ''' </summary>
    Public Overrides Sub Cargado()
        ContenedorAplicacion.btGuardar.IsVisible = False
        ContenedorAplicacion.siEstado.IsVisible = False

        Dim Fecha As Date = Date.Today
        teFechaFin.EditValue = Fecha
        teFechaInicio.EditValue = Fecha.AddDays(-30)


    End Sub
#End Region

#Region "Conexión MVVM"

    ''' <summary>
    ''' The load is an Async Sub that is not awaited, so Consulta is returned before the grid is
    ''' filled. Calls with neither flag set load nothing.
    ''' </summary>
    Public Overrides Function EstableceDCPrincipal(Optional Background As Boolean = False, Optional FuerzaNuevo As Boolean = False, Optional Refrescar As Boolean = False) As tsWPF.Comun.EstadosAplicacion


        If Background Or Refrescar Then

            ObtienemovimientosAsync(bd, Background)

        End If

        Return tsWPF.Comun.EstadosAplicacion.Consulta

    End Function

    ''' <summary>
    ''' The only template has id 0, which is the case that ucMovimientosCaja_ImprimirPlantilla
    ''' handles, and it is preselected.
    ''' </summary>
    Public Overrides Sub EstableceDataContextSecundarios(Optional Background As Boolean = False)

        Dim data As New List(Of tsWPF.Plantilla)
        data.Add(New tsWPF.Plantilla With {.idPlantilla = 0, .Descripcion = "RECIBO"})

        ContenedorAplicacion.cbPlantillaAImprimir.ItemsSource = data
        If data.Count > 0 Then
            ContenedorAplicacion.bePlantilla.EditValue = data.First.idPlantilla
        End If

    End Sub

    Public Overrides Sub EstableceTitulo()
        docpanel.Caption = "Movimientos Caja"
    End Sub


    Public Overrides ReadOnly Property idRegistroAplicacionActual As String
        Get
            Return "movimientoscaja"
        End Get
    End Property

    Public Overrides ReadOnly Property NombreTablaBase As String
        Get
            Return "movimientoscaja"
        End Get
    End Property

    Public Overrides ReadOnly Property DescripcionRegistro As String
        Get
            Return "Movimientos Caja"
        End Get
    End Property


    Public Overrides Function ObtieneBD() As Object
        ' Each call creates a fresh context and replaces the one held in bd.
        bd = gestionseltefenEntities.NuevoContexto(False, False, True, Nothing, True, Nothing)
        Return bd
    End Function

    Public Overrides Function ObtienePermisos() As tsWPF.Permisos
        Return Utilidades.ObtienePermisos(bd, "AP.ADMINISTRATIVOS", Utilidades.dsc.idUsuario)
    End Function

#End Region

#Region "Botones"
    Private Sub Nuevo() Handles MyBase.BotonNuevoPulsado
        AbrirAp(New ucMovimientoCaja(Nothing), OtrosParametros)
    End Sub

#End Region

#Region "Eventos"

    ''' <summary>
    ''' The link acts on the grid's current row. Column names are compared in lower case.
    ''' </summary>
    Private Sub ap_Enlazar(Celda As EditGridCellData, Defecto As Boolean) Handles MyBase.Enlazar
        Dim r As movimientoscaja = gc.CurrentItem

        Select Case Celda.Column.FieldName.ToLower
            Case "referenciadocumento"
                If r.idFacturaRecibida IsNot Nothing Then
                    Dim idFacturaRecibida As Integer = r.idFacturaRecibida.Value
                    AbrirAp(New ucFacturaRecibida(idFacturaRecibida), OtrosParametros)
                End If
            Case "razonsocial"
                ' When the row has no received invoice, idEntidad keeps its default of 0 and the
                ' entity screen opens with that id.
                Dim idEntidad As Integer
                If r.idFacturaRecibida IsNot Nothing Then
                    idEntidad = r.facturasrecibidas.idProveedor
                End If
                AbrirAp(New ucEntidad(idEntidad), OtrosParametros)
            Case "idmovimiento"
                Dim idMovimiento As Integer = r.idMovimiento
                AbrirAp(New ucMovimientoCaja(idMovimiento), OtrosParametros)

        End Select
    End Sub

    Private Sub ap_AntesGuardar(sender As Object, e As ItemClickEventArgs, ByRef Cancelar As Boolean, ByRef MensajesError As Hashtable, OpcionGuardado As Integer) Handles MyBase.AntesGuardar
    End Sub
#End Region

#Region "Busquedas"

    ''' <summary>
    ''' The query runs on the bd field.
    ''' </summary>
    Public Function ObtieneMovimientosCaja(ByRef DataContext As Object, BackGround As Boolean, TextoBusqueda As String, FechaDesde As Date?, FechaHasta As Date?, IncluirTodos As Boolean?) As List(Of movimientoscaja)
        Dim data As IQueryable(Of movimientoscaja)
        Dim resultado As New List(Of movimientoscaja)
        Dim cont As Integer = 0

        ' Up to four attempts: each failure raises cont, and after the fourth the error is passed
        ' on to the caller.
        Do
            Try

                ' With search text, only the text condition applies. The date range and the date
                ' ordering are used only when the text is empty.
                If TextoBusqueda <> "" Then

                    ' A one-element parameter array for the dynamic Where; its single slot holds
                    ' Nothing.
                    Dim parametros(0) As Object
                    Dim Condiciones As String = tsWPF.Utilidades.Varias.GeneraExpresionBusqueda(TextoBusqueda, _CamposBusquedaNumericos, _CamposBusquedaAlfabeticos, Nothing, Nothing, "and")

                    data = CType(bd.movimientoscaja.Include("facturas.entidades").Include("facturasrecibidas.entidades").Include("cajas"), IQueryable(Of movimientoscaja)).Where(Condiciones, parametros)

                Else
                    data = bd.movimientoscaja.Include("facturas.entidades").Include("facturasrecibidas.entidades").Include("cajas").OrderByDescending(Function(x As movimientoscaja) x.Fecha)


                    Dim FechaInicio As Date? = FechaDesde
                    If FechaInicio IsNot Nothing Then
                        data = data.Where(Function(x As movimientoscaja) x.Fecha >= FechaInicio.Value)
                    End If

                    Dim FechaFin As Date? = FechaHasta
                    If FechaFin IsNot Nothing Then
                        ' The end date is made exclusive on the following day. For an end date D
                        ' at midnight, a movement at 18:00 on D passes because it is still before
                        ' D plus one day.
                        FechaFin = FechaFin.Value.AddDays(1)
                        data = data.Where(Function(x As movimientoscaja) x.Fecha < FechaFin.Value)
                    End If
                End If

                ' When IncluirTodos is Nothing, Not gives Nothing, which the If treats as False. A
                ' checkbox in the indeterminate state therefore shows closed movements too.
                If Not IncluirTodos Then
                    data = data.Where(Function(x As movimientoscaja) x.idMovimientoCierre Is Nothing)
                End If

                ' OrderBy replaces the earlier descending date order, so results come out oldest
                ' creation first.
                resultado = data.OrderBy(Function(x As movimientoscaja) x.FechaCreacion).ToList

                Exit Do
            Catch ex As Exception
                cont += 1
                If cont > 3 Then
                    Throw
                Else
                    ' Jumps to the label at the end of the loop body, so Loop runs the query
                    ' again.
                    GoTo reintento
                End If
            End Try


            Exit Do
reintento:


        Loop


        Return resultado
    End Function

    Public Async Sub ObtienemovimientosAsync(bd As gestionseltefenEntities, Background As Boolean)
        Try

            Dim data As New List(Of movimientoscaja)
            ' The filter controls are read here on the UI thread, because the Task.Run body cannot
            ' touch WPF controls.
            Dim Buscar As String = ObjetExtensions.ObjetoNothingAVacio(teBusqueda.EditValue)
            Dim FechaInicio As Date? = teFechaInicio.EditValue
            Dim FechaFin As Date? = teFechaFin.EditValue
            Dim IncluirTodos As Boolean? = cbIncluirTodos.IsChecked

            If Background Then
                ' The container is disabled only for background loads. The Finally block enables
                ' it again on both paths.
                ContenedorAplicacion.IsEnabled = False
                Await Task.Run(Sub()

                                   data = ObtieneMovimientosCaja(bd, Background, Buscar, FechaInicio, FechaFin, IncluirTodos)
                               End Sub)
            Else
                ' The foreground path queries synchronously on the UI thread while the splash
                ' screen is shown.
                If Not DXSplashScreen.IsActive Then DXSplashScreen.Show(Of tsWPF.SplashScreenJalberen)()
                DXSplashScreen.SetState("Buscando Movimientos Caja ...")
                data = ObtieneMovimientosCaja(bd, Background, Buscar, FechaInicio, FechaFin, IncluirTodos)

            End If

            ' After the Await, execution continues on the UI thread's context, so the grid can be
            ' assigned here.
            gc.ItemsSource = data
            DataContext = data

        Catch ex As Exception
            ' The splash screen is closed before the error box appears. Finally checks IsActive
            ' again, so it never closes the splash screen twice.
            If DXSplashScreen.IsActive Then DXSplashScreen.Close()
            DXMessageBox.Show(ex.Message, "Error")

        Finally
            ContenedorAplicacion.IsEnabled = True
            If DXSplashScreen.IsActive Then DXSplashScreen.Close()
        End Try
    End Sub

#End Region

    Private Sub BtBuscar_Click(sender As Object, e As RoutedEventArgs)
        ' The call is not awaited. Errors are handled inside ObtienemovimientosAsync.
        ObtienemovimientosAsync(bd, False)
    End Sub

    Private Sub ucMovimientosCaja_ImprimirPlantilla(sender As Object, e As ItemClickEventArgs, idPlantilla As Integer) Handles MyBase.ImprimirPlantilla
        Select Case idPlantilla
            Case 0 'RECIBO 
                If gc.CurrentItem IsNot Nothing Then
                    Dim r As movimientoscaja = gc.CurrentItem

                    ' Printing goes on only when the save button is enabled and Guardar returns
                    ' False (saved). Otherwise Cancelar stays True.
                    Dim Cancelar As Boolean = True
                    If ContenedorAplicacion.btGuardar.IsEnabled Then
                        ' Guardar's result is used as the cancel flag, so False means printing may
                        ' go ahead.
                        Cancelar = Guardar(Nothing, Nothing, False, True, 0)
                    End If


                    If Not Cancelar Then
                        Dim Desde As String = "RECIBO"
                        ' First throws when no template has the code RECIBO. That exception is not
                        ' caught here.
                        Dim idPlantillaConsulta = (From x As plantillas In bd.plantillas Where x.Codigo = Desde Select x).First.idPlantilla

                        Dim movimientoscaja As New List(Of movimientoscaja)
                        ' When the row's date equals Nothing, both Fecha and FechaCreacion are
                        ' filled from bbdd.AhoraMysql before the receipt is printed.
                        If r.Fecha = Nothing Then
                            r.Fecha = bbdd.AhoraMysql(bd)
                            r.FechaCreacion = r.Fecha
                        End If
                        movimientoscaja.Add(r)
                        FuncionesDinamicas.ImprimeDocumento(movimientoscaja, idPlantillaConsulta)

                    End If


                End If

        End Select

    End Sub
End Class
