' Lists receipts from the vf_recibosextendidos view that share a policy and effective date with
' another receipt in a chosen date range. The grid's columns are built from that view type when
' the control loads. A refresh or the search button reads the date and text editors, runs the
' duplicate query and binds the result to both the grid and the DataContext. Background loads run
' on a worker thread with retries while the container is disabled; foreground loads run on the UI
' thread behind a splash screen. Clicking a receipt code or policy number cell opens that record's
' screen.
Imports bdGestionSeltefen
Imports tsWPF
Imports tsWPF.Comun
Imports System.Windows
Imports System.Linq.Dynamic

Public Class ucRecibosDuplicados

    ''' <summary>
    ''' Context set only by ObtieneBD and then used by ObtienePermisos and the query, so ObtieneBD
    ''' must run before either of them.
    ''' </summary>
    Dim bd As GestionSeltefenEntities

#Region " Overrides "

    Public Overrides ReadOnly Property idRegistroAplicacionActual As String
        Get
            Return "ListadoRecibosDuplicados"
        End Get
    End Property

    Public Overrides ReadOnly Property DescripcionRegistro As String
        Get
            Return "Recibos"
        End Get
    End Property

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
        Me.docpanel.Caption = "Listado Recibos Duplicados"
    End Sub

    Public Overrides Sub Cargado()
        ' The grid is set up from the same type the query returns, so its columns match the rows
        ' bound later.
        Dim t As Type = GetType(vf_recibosextendidos)

        Me.gc.AgregaTodosCampos(t, False, True)

        HabilitarRefresco = True
        GridSeleccion = gc
    End Sub

    Private Sub Nuevo() Handles MyBase.BotonNuevoPulsado
        FuncionesDinamicas.AbrirAp(New ucRecibo(Nothing, Nothing, Nothing), "")
    End Sub

    ''' <summary>
    ''' Loads only on an explicit refresh, or on a background refresh when the grid already has
    ''' data. It returns Inicial whatever the outcome.
    ''' </summary>
    Public Overrides Function EstableceDCPrincipal(Optional Background As Boolean = False, Optional FuerzaNuevo As Boolean = False, Optional Refrescar As Boolean = False) As EstadosAplicacion

        Try

            ' Example: Background True with no ItemsSource yet and Refrescar False skips the
            ' query, so the first background pass leaves the grid empty.
            If (Background AndAlso Me.gc.ItemsSource IsNot Nothing) Or Refrescar Then
                ObtieneRecibosAsync(Me.bd, Background)
            End If

        Catch ex As Exception
            FuncionesDinamicas.ErrorNoControladoAp(Me, ex)
            If DevExpress.Xpf.Core.DXSplashScreen.IsActive Then
                DevExpress.Xpf.Core.DXSplashScreen.Close()
            End If
            DevExpress.Xpf.Core.DXMessageBox.Show(ex.Message, "Error")
        End Try

        Return EstadosAplicacion.Inicial
    End Function

    Public Overrides Function ObtieneBD() As Object
        Me.bd = GestionSeltefenEntities.NuevoContexto(False, False, True, Nothing, True, Nothing)
        Return Me.bd
    End Function

    Public Overrides Function ObtienePermisos() As tsWPF.Permisos
        ' Permissions come from a general security key, and modify and delete are then cleared
        ' whatever the user holds.
        Dim p = bdGestionSeltefen.Utilidades.ObtienePermisos(Me.bd, "AP.SEG-GENERALES", bdGestionSeltefen.Utilidades.dsc.idUsuario)
        p.Modificar = False
        p.Eliminar = False
        Return p
    End Function

#End Region

    Sub New()

        ' Llamada necesaria para el diseñador.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

    End Sub

    Private Sub ap_Enlazar(Celda As DevExpress.Xpf.Grid.EditGridCellData, Defecto As Boolean) Handles MyBase.Enlazar

        ' The row is taken from the grid's current item, and its ids drive which screen opens.
        Dim rd As vf_recibosextendidos = Me.gc.CurrentItem

        ' Field names are compared in lower case, so column name casing doesn't affect the match.
        Select Case Celda.Column.FieldName.ToLower

            Case "codigorecibo"

                Dim id As Integer = rd.idRecibo
                Dim apActiva As ucRecibo = New ucRecibo(Nothing, Nothing, Nothing)
                FuncionesDinamicas.AbrirAp(New ucRecibo(id, Nothing, Nothing), "")

            Case "numeropoliza"

                Dim id As Integer = rd.idPoliza
                FuncionesDinamicas.AbrirAp(New ucPolizaSG(id, Nothing, Nothing), "")

        End Select

    End Sub
    ''' <summary>
    ''' Returns non-cancelled receipts whose policy and effective date pair occurs more than once
    ''' within the inclusive date range.
    ''' </summary>
    Function ObtieneRecibos(ByRef Background As Boolean, FechaInicio As Date, FechaFin As Date, TextoBusqueda As String) As List(Of vf_recibosextendidos)

        Dim contReintento As Integer = 0
        Do
            Try

                Dim q As IQueryable(Of vf_recibosextendidos)

                Dim qFechas As IQueryable(Of vf_recibosextendidos)
                qFechas = From x As vf_recibosextendidos In Me.bd.vf_recibosextendidos
                                Where x.FechaBaja = Nothing And
                                              x.FechaEfecto >= FechaInicio And
                                              x.FechaEfecto <= FechaFin

                ' Example: two receipts for policy 7 dated the same day form a group of 2, and
                ' both are kept. A third receipt for policy 7 on another date is in a group of 1
                ' and is dropped. Grouping runs after the date filter, so a twin outside the range
                ' isn't counted.
                q = qFechas.GroupBy(Function(x) New With {x.idPoliza, x.FechaEfecto}).Where(Function(x) x.Count > 1).SelectMany(Function(x) x)

                ' The text filter applies after grouping, so a duplicate can be listed even when
                ' its twin doesn't match the text.
                If TextoBusqueda <> "" Then
                    Dim param(0) As Object
                    ' Builds a System.Linq.Dynamic predicate over the alphabetic search fields,
                    ' with the parts joined by "and".
                    Dim expWhere As String = tsWPF.Utilidades.Varias.GeneraExpresionBusqueda(TextoBusqueda, Nothing, _CamposBusquedaAlfabeticos, Nothing, Nothing, "and")
                    q = q.Where(expWhere, param)
                End If

                Return q.ToList

            Catch ex As Exception
                ' Foreground errors are rethrown at once. Background errors retry: failures 1 to 3
                ' loop again, and the fourth makes the count 4 and throws.
                If Not Background Then
                    Throw New Exception(ex.Message, ex)
                Else
                    contReintento += 1
                    If contReintento > 3 Then
                        Throw New Exception(ex.Message, ex)
                    End If
                End If
            End Try

        Loop

    End Function

    Private Sub BtBuscar_Click(sender As Object, e As RoutedEventArgs)
        ObtieneRecibosAsync(bd, False)
    End Sub

    ''' <summary>
    ''' As an Async Sub it can't be awaited by callers, so every error is caught and shown here.
    ''' </summary>
    Public Async Sub ObtieneRecibosAsync(bd As GestionSeltefenEntities, Background As Boolean)

        Try

            Dim lista As New List(Of vf_recibosextendidos)
            Dim fechaInicio As Date? = Nothing
            Dim fechaFin As Date? = Nothing

            If Me.teFechaInicio.EditValue IsNot Nothing Then fechaInicio = CType(Me.teFechaInicio.EditValue, Date?)
            If Me.teFechaFin.EditValue IsNot Nothing Then fechaFin = CType(Me.teFechaFin.EditValue, Date?)

            ' Both dates are required. Leaving here still runs Finally, which re-enables the
            ' container and closes any splash.
            If Not fechaInicio.HasValue Or Not fechaFin.HasValue Then
                DevExpress.Xpf.Core.DXMessageBox.Show("Las fechas de inicio y fin son obligatorias")
                Exit Try
            End If

            Dim textoBusqueda As String = Me.teBusqueda.Text.Trim

            If Background Then
                Me.ContenedorAplicacion.IsEnabled = False
                ' The container is disabled to block input until Finally re-enables it, while the
                ' query runs off the UI thread.
                Await Task.Run(Sub() lista = Me.ObtieneRecibos(Background, fechaInicio.Value, fechaFin.Value, textoBusqueda))
            Else
                If Not DevExpress.Xpf.Core.DXSplashScreen.IsActive Then
                    DevExpress.Xpf.Core.DXSplashScreen.Show(Of tsWPF.SplashScreenJalberen)()
                End If
                DevExpress.Xpf.Core.DXSplashScreen.SetState("Buscando Recibos ...")
                ' The foreground path queries synchronously on the UI thread, with the splash
                ' showing progress.
                lista = Me.ObtieneRecibos(Background, fechaInicio.Value, fechaFin.Value, textoBusqueda)
            End If

            Me.gc.ItemsSource = lista
            Me.DataContext = lista

        Catch ex As Exception
            FuncionesDinamicas.ErrorNoControladoAp(Me, ex)
            If DevExpress.Xpf.Core.DXSplashScreen.IsActive Then
                DevExpress.Xpf.Core.DXSplashScreen.Close()
            End If
            DevExpress.Xpf.Core.DXMessageBox.Show(ex.Message, "Error")
        Finally
            Me.ContenedorAplicacion.IsEnabled = True
            If DevExpress.Xpf.Core.DXSplashScreen.IsActive Then
                DevExpress.Xpf.Core.DXSplashScreen.Close()
            End If
        End Try

    End Sub

    ''' <summary>
    ''' Fields matched by the free-text search box.
    ''' </summary>
    Private _CamposBusquedaAlfabeticos As String() = {"Tomador", "NumeroPoliza", "Matricula", "NumeroRecibo", "CodigoRecibo"}

End Class
