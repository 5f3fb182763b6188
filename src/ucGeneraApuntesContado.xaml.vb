' Lists receipts that have no remittance, no payment date and a qualifying payment type, and on
' save posts the ones the user selects. Loading fills grid gc from ObtieneRecibos, either
' synchronously under a splash screen or on a worker task with the container disabled. The same
' loader runs again after posting so the grid shows the new state. Queries, permissions and
' posting all share the context in bd, so ObtieneBD must have run before any of them.
Imports System.Windows
Imports bdGestionSeltefen
Imports tsWPF
Imports DevExpress.Xpf.Grid
Public Class ucGeneraApuntesContado
    Inherits tsWPF.tsUserControl
    Dim bd As bdGestionSeltefen.gestionseltefenEntities


    Public Overrides Readonly Property idRegistroAplicacionActual As String
        Get
            Return "GeneraApuntesContado"
        End Get
    End Property

    Public Overrides ReadOnly Property DescripcionRegistro As String
        Get
            Return "Recibos"
        End Get
    End Property
    Public Overrides ReadOnly Property NombreTablaBase As String
        Get
            Return "recibos"
        End Get
    End Property

    Public Overrides Sub EstableceDataContextSecundarios(Optional ByVal Background As Boolean = False)
    End Sub

    Public Overrides Sub EstableceTitulo()
        docpanel.Caption = "Generación Apuntes de contado"
    End Sub

    Public Overrides Sub Cargado()

        Dim tp As Type = GetType(vf_recibosextendidos)
        ' Builds the grid's columns from every property of vf_recibosextendidos and makes gc the
        ' grid whose selected rows the save handler reads.
        gc.AgregaTodosCampos(tp, False, True)
        HabilitarRefresco = True
        GridSeleccion = gc
        ContenedorAplicacion.btSeleccionar.IsChecked = True
        ContenedorAplicacion.btGuardar.IsVisible = True
    End Sub
    Public Overrides Function EstableceDCPrincipal(Optional Background As Boolean = False, Optional ByVal FuerzaNuevo As Boolean = False, Optional ByVal Refrescar As Boolean = False) As Comun.EstadosAplicacion
        Try
            ' ObtieneRecibosAsync is an Async Sub that handles its own errors, so this returns
            ' Activo at once; in background mode the list may still be loading.
            ObtieneRecibosAsync(bd, Background)
        Catch ex As Exception
            If DevExpress.Xpf.Core.DXSplashScreen.IsActive Then DevExpress.Xpf.Core.DXSplashScreen.Close()
            DevExpress.Xpf.Core.DXMessageBox.Show(ex.Message, "Error")
        End Try

        Return Comun.EstadosAplicacion.Activo
    End Function
    Public Overrides Function ObtieneBD() As Object
        ' Creates a fresh context on each call and keeps it in bd; bd stays Nothing until this
        ' runs.
        bd = gestionseltefenEntities.NuevoContexto(False, False, True, Nothing, True, Nothing)

        Return bd
    End Function
    Public Overrides Function ObtienePermisos() As tsWPF.Permisos
        ' Takes the user's permissions under AP.CONTABILIDAD, then forces Eliminar and Nuevos off
        ' whatever they were.
        Dim p As tsWPF.Permisos = Utilidades.ObtienePermisos(bd, "AP.CONTABILIDAD", Utilidades.dsc.idUsuario)
        p.Eliminar = False
        p.Nuevos = False
        Return p
    End Function
    Public Sub New()

        ' Llamada necesaria para el designer.
        InitializeComponent()

        ' Inicialice cualquier otra inicialización después de la llamada a InitializeComponent().
        AddHandler AntesGuardar, AddressOf ucGeneraApuntesContado_AntesGuardar

    End Sub

    ' The selected cash receipts get their cash entry and payment date (recibos.ContabilizaRecibosContado;
    ' ucFacturacionRecibos bills them); the container's own save never runs.
    Private Sub ucGeneraApuntesContado_AntesGuardar(sender As Object, e As DevExpress.Xpf.Bars.ItemClickEventArgs, ByRef Cancelar As Boolean, ByRef MensajesError As Hashtable, OpcionGuardado As Integer)
        ' Set first so that every exit, including the empty-selection return and the Catch, leaves
        ' the save cancelled.
        Cancelar = True
        Try
            ' With nothing loaded yet, an empty list is used instead of reading the selection,
            ' which leads to the "nothing selected" message.
            Dim recs As List(Of vf_recibosextendidos) = If(gc.ItemsSource Is Nothing, New List(Of vf_recibosextendidos), gc.ElementosSeleccionados.Cast(Of vf_recibosextendidos).ToList)
            If recs.Count = 0 Then
                DevExpress.Xpf.Core.DXMessageBox.Show("No se ha seleccionado ningún recibo")
                Return
            End If
            If Not DevExpress.Xpf.Core.DXSplashScreen.IsActive Then DevExpress.Xpf.Core.DXSplashScreen.Show(Of SplashScreenJalberen)()
            DevExpress.Xpf.Core.DXSplashScreen.SetState("Generando apuntes de contado ...")
            ' n counts the entries actually generated, so it can be lower than recs.Count.
            Dim n = recibos.ContabilizaRecibosContado(bd, recs.Select(Function(x) x.idRecibo).ToList)
            If DevExpress.Xpf.Core.DXSplashScreen.IsActive Then DevExpress.Xpf.Core.DXSplashScreen.Close()
            DevExpress.Xpf.Core.DXMessageBox.Show($"Se han generado {n} apuntes de contado de {recs.Count} recibos. Los no facturados, o cuyo tomador no tiene cuenta contable, quedan pendientes.")
            ' Reloads so that receipts that now have a payment date fail the FechaPago filter and
            ' leave the grid.
            ObtieneRecibosAsync(bd, False)
        Catch ex As Exception
            If DevExpress.Xpf.Core.DXSplashScreen.IsActive Then DevExpress.Xpf.Core.DXSplashScreen.Close()
            ErrorNoControladoAp(Me, ex)
            DevExpress.Xpf.Core.DXMessageBox.Show(ex.Message, "Error")
        End Try
    End Sub


    Private Sub ap_Enlazar(ByVal Celda As DevExpress.Xpf.Grid.EditGridCellData, ByVal Defecto As Boolean) Handles Me.Enlazar
        Dim recibo As vf_recibosextendidos = gc.CurrentItem
        Dim campo As String
        Dim i As Integer
        ' Lower-casing the field name makes the column match case-insensitive; columns other than
        ' these two do nothing.
        campo = Celda.Column.FieldName.ToLower
        Select Case campo
            Case "codigorecibo"
                i = recibo.idRecibo
                Dim n = New ucRecibo(Nothing, Nothing, Nothing)
                AbrirAp(New ucRecibo(i, Nothing, Nothing), "")
            Case "numeropoliza"
                i = recibo.idPoliza
                AbrirAp(New ucPolizaSG(i, Nothing, Nothing), "")
        End Select


    End Sub

    Public Function ObtieneRecibos(ByRef DataContext As Object, ByRef Background As Boolean) As List(Of vf_recibosextendidos)
        Dim v As IQueryable(Of vf_recibosextendidos) = Nothing

        Dim r As Integer = 0
Start:
        Try
            ' And binds tighter than Or, so the code TIPP.PE always qualifies, while any other
            ' TIPP enumeration qualifies only when ValorNumerico1 is 1.
            Dim idsTiposPago = (From x In bd.enumeraciones Where (x.Codigo = "TIPP.PE" Or (x.gruposenumeraciones.Grupo = "TIPP") And x.ValorNumerico1 = 1) Select x.idEnumeracion).ToList

            ' This only composes the query; rows are read at ToList below, outside the retry loop.
            v = From x In bd.vf_recibosextendidos Where x.idRemesa Is Nothing And x.FechaPago Is Nothing And (idsTiposPago).Contains(x.idTipoPago)
        Catch ex As Exception
            r += 1
            ' Retries on failure; on the fourth failure r is 4, so the error is thrown after four
            ' attempts in total.
            If r > 3 Then Throw New Exception(ex.Message, ex)
            GoTo Start
        End Try
        Return v.ToList

    End Function




    Private Sub BtBuscar_Click(sender As Object, e As RoutedEventArgs)
        ObtieneRecibosAsync(bd, False)
    End Sub
    Public Async Sub ObtieneRecibosAsync(ByVal bd As bdGestionSeltefen.gestionseltefenEntities, ByVal Background As Boolean)
        Dim Lista As List(Of vf_recibosextendidos) = New List(Of vf_recibosextendidos)

        Try

            If Background Then
                ContenedorAplicacion.IsEnabled = False
                ' The query runs on a pool thread while the container is disabled; Lista is
                ' assigned there and read after the Await.
                Await Task.Run(Sub() Lista = ObtieneRecibos(bd, Background))
            Else
                If Not DevExpress.Xpf.Core.DXSplashScreen.IsActive Then
                    DevExpress.Xpf.Core.DXSplashScreen.Show(Of SplashScreenJalberen)(WindowStartupLocation.CenterScreen)
                End If
                DevExpress.Xpf.Core.DXSplashScreen.SetState("Buscando Recibos ...")
                ' Without Background, the query runs on the UI thread behind the splash screen.
                Lista = ObtieneRecibos(bd, Background)

            End If


            gc.ItemsSource = Lista
            DataContext = Lista
        Catch ex As Exception
            If DevExpress.Xpf.Core.DXSplashScreen.IsActive Then DevExpress.Xpf.Core.DXSplashScreen.Close()
            DevExpress.Xpf.Core.DXMessageBox.Show(ex.Message, "Error")
            Exit Sub
        Finally

            ' Finally also runs after the Exit Sub in Catch, so the container is re-enabled and
            ' the splash closed on every path.
            ContenedorAplicacion.IsEnabled = True
            If DevExpress.Xpf.Core.DXSplashScreen.IsActive Then DevExpress.Xpf.Core.DXSplashScreen.Close()

        End Try

    End Sub

End Class
