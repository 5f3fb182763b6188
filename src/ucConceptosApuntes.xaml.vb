' Loads records of the conceptosapuntes entity set into the grid `gc`, optionally filtered by the
' text in `teBusqueda`, and opens a `ucConceptoApuntes` editor for a new or linked record.
' `ObtieneBD` creates the context stored in `bd`, which the permission check and every query then
' use. `EstableceDCPrincipal` and the search button both go through
' `ObtieneConceptosApuntesAsync`, which runs the `ObtieneConceptosApuntes` query either on a
' worker task or on the UI thread and binds the result.
Imports System.Linq.Dynamic
Imports bdGestionSeltefen
Imports DevExpress.Xpf.Bars
Imports tsl5.Extensiones
Imports tsWPF
Imports DevExpress.Xpf.Grid

''' <summary>
''' Interaction logic for ucConceptosApuntes.xaml
''' </summary>
Public Class ucConceptosApuntes

    Inherits tsUserControl

#Region "Declaraciones"

    ''' <summary>
    ''' Assigned only in ObtieneBD, so queries and ObtienePermisos need ObtieneBD to have run first.
    ''' </summary>
    Dim bd As gestionseltefenEntities

    ''' <summary>
    ''' Field lists handed to GeneraExpresionBusqueda to build the dynamic Where filter from the
    ''' search text.
    ''' </summary>
    Private _CamposBusquedaNumericos() As String = {"idConcepto"}
    Private _CamposBusquedaAlfabeticos() As String = {"Codigo", "Concepto"}

#End Region

#Region "Propiedades Heredadas"

    Public Overrides Sub Cargado()

        ' The list saves nothing itself; records are edited in the ucConceptoApuntes opened from
        ' here.
        ContenedorAplicacion.btGuardar.IsVisible = False
        ContenedorAplicacion.siEstado.IsVisible = False

        HabilitarRefresco = True

    End Sub

    Public Overrides Function EstableceDCPrincipal(Optional Background As Boolean = False, Optional FuerzaNuevo As Boolean = False, Optional Refrescar As Boolean = False) As Comun.EstadosAplicacion
        ' Data is loaded only when Background or Refrescar is set; FuerzaNuevo is ignored, and
        ' Borrando is returned in every case.
        If Background Or Refrescar Then
            ObtieneConceptosApuntesAsync(Background)
        End If
        Return Comun.EstadosAplicacion.Borrando
    End Function

    Public Overrides Sub EstableceDataContextSecundarios(Optional Background As Boolean = False)
    End Sub

    Public Overrides Sub EstableceTitulo()
        docpanel.Caption = "Conceptos Apuntes"
    End Sub

    Public Overrides ReadOnly Property idRegistroAplicacionActual As String
        Get
            Return "ConceptosApuntes"
        End Get
    End Property

    Public Overrides ReadOnly Property NombreTablaBase As String
        Get
            Return "conceptosapuntes"
        End Get
    End Property

    Public Overrides ReadOnly Property DescripcionRegistro As String
        Get
            Return "Conceptos Apuntes"
        End Get
    End Property

    Public Overrides Function ObtieneBD() As Object
        bd = gestionseltefenEntities.NuevoContexto(False, False, True, Nothing, True, Nothing)
        Return bd
    End Function

    Public Overrides Function ObtienePermisos() As tsWPF.Permisos
        Return bdGestionSeltefen.Utilidades.ObtienePermisos(bd, "AP.CONTABILIDAD", bdGestionSeltefen.Utilidades.dsc.idUsuario)
    End Function

#End Region

    Public Sub New()

        ' Llamada necesaria para el diseñador.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

    End Sub

    Private Sub Nuevo() Handles Me.BotonNuevoPulsado
        Dim u As ucConceptoApuntes

        u = New ucConceptoApuntes(Nothing)
        AbrirAp(u, "")
    End Sub

    Private Sub ap_Enlazar(Celda As EditGridCellData, Defecto As Boolean) Handles Me.Enlazar

        ' Clicking a linked idConcepto cell opens the editor for the grid's current record.
        Dim c As conceptosapuntes = gc.CurrentItem

        Select Case Celda.Column.FieldName.ToLower
            Case "idconcepto"
                AbrirAp(New ucConceptoApuntes(c.idConcepto), "")
        End Select
    End Sub


    Private Sub ap_AntesGuardar(sender As Object, e As ItemClickEventArgs, ByRef Cancelar As Boolean, ByRef MensajesError As Hashtable, OpcionGuardado As Integer) Handles Me.AntesGuardar


    End Sub

    Public Function ObtieneConceptosApuntes(ByRef Background As Boolean, TextoBusqueda As String) As List(Of conceptosapuntes)

        Dim ListaConceptos As New List(Of conceptosapuntes)
        Dim x As IQueryable(Of conceptosapuntes)
        Dim NumeroOrdenConsulta As Integer = 0

        ' Retries the query on failure. In the foreground the first error is rethrown. In the
        ' background the counter reaches 1, 2 and 3 on the first three failures and the fourth
        ' failure (4 > 3) is rethrown, so at most four attempts run.
        Do

            Try
                If TextoBusqueda <> "" Then
                    ' The expression is passed with a one-element parameter array whose element is
                    ' left as Nothing.
                    Dim paramvalue(0) As Object 'Tan solo un parametro
                    Dim ExpresionDinamica As String = tsWPF.Utilidades.Varias.GeneraExpresionBusqueda(TextoBusqueda, _CamposBusquedaNumericos, _CamposBusquedaAlfabeticos, Nothing, Nothing, "and")
                    x = bd.conceptosapuntes.Where(ExpresionDinamica, paramvalue)
                Else
                    ' Without search text, all records are returned, sorted by Concepto
                    ' descending; a filtered query adds no ordering.
                    x = bd.conceptosapuntes.OrderByDescending(Function(c) c.Concepto)
                End If
                ListaConceptos = x.ToList
                Exit Do


            Catch ex As Exception

                If Not Background Then
                    Throw New Exception(ex.Message, ex)
                Else
                    NumeroOrdenConsulta += 1
                    If NumeroOrdenConsulta > 3 Then
                        Throw New Exception(ex.Message, ex)
                    End If
                End If

            End Try

        Loop

        Return ListaConceptos

    End Function

    Private Sub BtBuscar_Click(sender As Object, e As Windows.RoutedEventArgs)
        ObtieneConceptosApuntesAsync(False)
    End Sub

#Region "Acceso BBDD Entity Framework DocumentosTarea"

    Public Async Sub ObtieneConceptosApuntesAsync(Background As Boolean)

        Try

            Dim TextoBusqueda As String
            Dim ListaConceptos As List(Of conceptosapuntes)

            ListaConceptos = New List(Of conceptosapuntes)
            ' Read on the UI thread before any worker task starts, because the editor cannot be
            ' touched from the task.
            TextoBusqueda = ObjetoNothingAVacio(teBusqueda.EditValue)

            If Background Then
                ContenedorAplicacion.IsEnabled = False
                ' Background loads run on the thread pool with the container disabled. After the
                ' Await, execution resumes on the UI context, so the grid can be assigned below.
                Await Task.Run(Sub()
                                   ListaConceptos = ObtieneConceptosApuntes(Background, TextoBusqueda)
                               End Sub)
            Else
                If Not DevExpress.Xpf.Core.DXSplashScreen.IsActive Then
                    DevExpress.Xpf.Core.DXSplashScreen.Show(Of tsWPF.SplashScreenJalberen)(Windows.WindowStartupLocation.CenterScreen, Nothing, DevExpress.Xpf.Core.SplashScreenClosingMode.Default)
                End If
                DevExpress.Xpf.Core.DXSplashScreen.SetState("Buscando Facturas Recibidas ...")
                ' Foreground loads run synchronously on the UI thread behind a splash screen.
                ListaConceptos = ObtieneConceptosApuntes(Background, TextoBusqueda)
            End If

            gc.ItemsSource = ListaConceptos
            DataContext = ListaConceptos

        Catch ex As Exception
            ' Being an Async Sub, errors cannot reach the caller, so they are reported here in a
            ' message box.
            If DevExpress.Xpf.Core.DXSplashScreen.IsActive Then DevExpress.Xpf.Core.DXSplashScreen.Close()
            DevExpress.Xpf.Core.DXMessageBox.Show(ex.Message, "Error")
        Finally

            ' Runs on success and failure alike, so the container is never left disabled and the
            ' splash never left open.
            ContenedorAplicacion.IsEnabled = True
            If DevExpress.Xpf.Core.DXSplashScreen.IsActive Then DevExpress.Xpf.Core.DXSplashScreen.Close()

        End Try

    End Sub

#End Region

End Class
