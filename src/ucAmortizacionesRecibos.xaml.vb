' Lists receipt amortization plans from the ve_amortizacionrecibos view in the grid gc. Rows are
' filtered by a registration date range, an include-all checkbox and free search text, and
' clicking a linked cell opens a detail screen. The base tsUserControl drives the lifecycle:
' ObtieneBD creates the shared context bd, which the query, permission and link methods all read,
' so it must run before them. EstableceDCPrincipal and the search button both go through
' ObtieneAmortizacionesRecibosAsync. That method reads the filter controls on the UI thread, then
' runs ObtieneAmortizacionesRecibos either on a background task or synchronously behind a splash
' screen.
Imports System.ComponentModel.DataAnnotations
Imports System.Windows
Imports bdGestionSeltefen
Imports DevExpress.Office.Utils
Imports DevExpress.Xpf.Bars
Imports DevExpress.Xpf.Core
Imports DevExpress.Xpf.Docking
Imports DevExpress.Xpf.Editors
Imports DevExpress.Xpf.Editors.Helpers
Imports DevExpress.Xpf.Editors.Settings
Imports DevExpress.Xpf.Grid
Imports DevExpress.Xpf.LayoutControl
Imports DevExpress.Xpf.Spreadsheet
Imports System.Data
Imports System.Data.SqlClient
Imports System.Data.Entity.QueryableExtensions
Imports tsWPF
Imports System.Runtime.CompilerServices
Imports System.Data.Entity
Imports System.Windows.Markup
Imports DevExpress.XtraRichEdit.Model
Imports System.Linq.Dynamic
Imports System.Net.Mail
Imports System.Threading.Tasks
Imports DevExpress.Data.Linq.Helpers
Imports DevExpress.Data.Mask
Imports DevExpress.Office.History
Imports DevExpress.Spreadsheet
Imports tsWPF.Utilidades
Imports DevExpress.Data.Filtering.Helpers
Imports System.ComponentModel
Imports bdGestionSeltefen.Utilidades

Public Class ucAmortizacionesRecibos
    Inherits tsUserControl


    ''' <summary>
    ''' Shared entity context, assigned only in ObtieneBD and reused by the grid query, the
    ''' permission lookup and the Tomador link lookup.
    ''' </summary>
    Private bd As gestionseltefenEntities
    ''' <summary>
    ''' Field names handed to GeneraExpresionBusqueda, split by type so each search field is matched
    ''' as a number or as text.
    ''' </summary>
    Private _CamposBusquedaNumericos As String() = New String() {"idAmortizacion"}
    Private _CamposBusquedaAlfabeticos As String() = New String() {"CodigoRecibo", "NumeroCuenta", "Tomador"}
    Public Overrides ReadOnly Property idRegistroAplicacionActual As String
    Get
        Return "Amortizaciones" 'por defecto
    End Get
    End Property
    Public Overrides ReadOnly Property DescripcionRegistro As String
        Get
            Return "Amortizaciones de registo"
        End Get
    End Property

    Public Overrides ReadOnly Property NombreTablaBase As String
        Get
            Return "ve_amortizacionrecibos"
        End Get
    End Property

    Public Overrides Sub EstableceDataContextSecundarios(Optional Background As Boolean = False)

    End Sub

    Public Overrides Sub EstableceTitulo()
        docpanel.Caption = "Amortizaciones"
    End Sub

    Public Overrides Sub Cargado()
        Dim t As Type = GetType(ve_amortizacionrecibos)
        gc.AgregaTodosCampos(t, False, True)
    End Sub


    ''' <summary>
    ''' Loads data only when Background or Refrescar is set, and returns Consulta either way. The
    ''' load is an Async Sub, so with Background this returns before the rows arrive, and load
    ''' errors are handled inside that sub rather than here.
    ''' </summary>
    Public Overrides Function EstableceDCPrincipal(Optional Background As Boolean = False, Optional FuerzaNuevo As Boolean = False, Optional Refrescar As Boolean = False) As Comun.EstadosAplicacion
        Try
            If Background Or Refrescar Then
                ObtieneAmortizacionesRecibosAsync(bd, Background)
            End If
        Catch ex As Exception
            FuncionesDinamicas.ErrorNoControladoAp(Me, ex)
            DXMessageBox.Show(ex.Message, "Error")
        End Try
        Return Comun.EstadosAplicacion.Consulta

    End Function

    Public Overrides Function ObtieneBD() As Object
        bd = gestionseltefenEntities.NuevoContexto(False, False, True, Nothing, True, Nothing)
        Return bd
    End Function

    Public Overrides Function ObtienePermisos() As tsWPF.Permisos

        ' Permissions come from the "AP.CONTABILIDAD" application entry for the current user, then
        ' deletion is forced off.
        Dim p As tsWPF.Permisos = bdGestionSeltefen.Utilidades.ObtienePermisos(bd, "AP.CONTABILIDAD", dsc.idUsuario)

        ' Deleting is turned off; Nuevo opens a new plan in the detail screen.
        p.Eliminar = False
        Return p
    End Function

    Private Sub ucAmortizacionesRecibos_BotonNuevoPulsado() Handles Me.BotonNuevoPulsado
        FuncionesDinamicas.AbrirAp(New ucAmortizacionRecibos(Nothing), "")
    End Sub

    ''' <summary>
    ''' Builds one IQueryable from the filters and materializes it. A foreground failure is rethrown
    ''' at once. A background failure retries the whole query: intentos reaches 4 on the fourth
    ''' failure, so at most four attempts are made.
    ''' </summary>
    Public Function ObtieneAmortizacionesRecibos(ByVal BackGround As Boolean, ByVal FechaInicio As Date?, ByVal FechaFin As Date?, ByVal Todos As Boolean, ByVal TextoBusqueda As String) As List(Of bdGestionSeltefen.ve_amortizacionrecibos)
        Dim l As List(Of bdGestionSeltefen.ve_amortizacionrecibos) = Nothing
        Dim q As IQueryable(Of bdGestionSeltefen.ve_amortizacionrecibos) = Nothing
        Dim intentos As Integer = 0
        Do
            Try

                If Not Todos Then
                    q = bd.Obtiene_ve_amortizacionrecibos.Where(Function(x) x.FechaBaja Is Nothing And x.FechaFinAmortizacion >= Today)
                Else
                    q = bd.Obtiene_ve_amortizacionrecibos
                End If

                If FechaInicio IsNot Nothing Then
                    q = q.Where(Function(x) x.FechaAlta >= FechaInicio)
                End If
                If FechaFin IsNot Nothing Then
                    ' Makes the end date inclusive of its whole day: an end date of day D at any
                    ' time becomes midnight of D+1, so rows registered at any hour of D pass the
                    ' strict less-than test.
                    Dim FechaLimite As Date = FechaFin.Value.Date.AddDays(1)
                    q = q.Where(Function(x) x.FechaAlta < FechaLimite)
                End If

                ' An empty search text adds no filter. Otherwise a dynamic LINQ expression over
                ' the search fields, joined with "and", is applied with the text passed as its
                ' parameter.
                If Not TextoBusqueda = "" Then
                    Dim expresionBusqueda As String = Varias.GeneraExpresionBusqueda(TextoBusqueda, _CamposBusquedaNumericos, _CamposBusquedaAlfabeticos, Nothing, Nothing, "and")
                    q = q.Where(expresionBusqueda, TextoBusqueda)
                End If

                ' Newest registrations first, with ties ordered by descending id so the order is
                ' repeatable.
                l = q.OrderByDescending(Function(x) x.FechaAlta).ThenByDescending(Function(x) x.idAmortizacion).ToList

                Exit Do
            Catch ex As Exception
                If Not BackGround Then
                    Throw New Exception(ex.Message, ex)
                Else
                    intentos += 1
                    If intentos > 3 Then
                        Throw New Exception(ex.Message, ex)
                    End If
                End If
            End Try
        Loop
        Return l
    End Function

    ''' <summary>
    ''' Handles link clicks on grid cells and reads the clicked row from gc.CurrentItem. The column
    ''' name is lower-cased before matching, so the Case labels are lower-case.
    ''' </summary>
    Private Sub ucAmortizacionesRecibos_Enlazar(ByVal Celda As DevExpress.Xpf.Grid.EditGridCellData, ByVal Defecto As Boolean) Handles Me.Enlazar
        Select Case Celda.Column.FieldName.ToLower
            Case "idamortizacion"
                Dim idAmortizacion As Integer = CType(gc.CurrentItem, bdGestionSeltefen.ve_amortizacionrecibos).idAmortizacion
                FuncionesDinamicas.AbrirAp(New ucAmortizacionRecibos(idAmortizacion), "")
            Case "codigorecibo"
                Dim idrecibo As Integer? = CType(gc.CurrentItem, bdGestionSeltefen.ve_amortizacionrecibos).idRecibo
                FuncionesDinamicas.AbrirAp(New ucRecibo(idRecibo, Nothing, Nothing), "")
            Case "tomador"
                ' The holder screen is found by matching the CIF against entidades. An empty CIF
                ' or no match does nothing, and with duplicate CIFs the first row returned is
                ' used.
                Dim cif As String = CType(gc.CurrentItem, bdGestionSeltefen.ve_amortizacionrecibos).CIFTomador
                If Not cif Is Nothing AndAlso cif <> "" Then
                    Dim ent As entidades = bd.entidades.FirstOrDefault(Function(x) x.CIF = cif)
                    If Not ent Is Nothing Then
                        FuncionesDinamicas.AbrirAp(New ucEntidad(ent.idEntidad), "")
                    End If
                End If
        End Select
    End Sub

    ''' <summary>
    ''' No action ids are handled yet; this only makes sure a splash screen left open is closed.
    ''' </summary>
    Private Sub ucAmortizacionesRecibos_EjecutarAccion(ByVal sender As Object, ByVal e As DevExpress.Xpf.Bars.ItemClickEventArgs, ByVal idAccion As Integer) Handles Me.EjecutarAccion
        Try
            Select Case idAccion
                Case 0

                Case Else

            End Select
            If DXSplashScreen.IsActive Then DXSplashScreen.Close()


        Catch ex As Exception
            FuncionesDinamicas.ErrorNoControladoAp(Me, ex)
            If DXSplashScreen.IsActive Then DXSplashScreen.Close()
            DXMessageBox.Show(ex.Message, "Error")
        End Try
    End Sub

    Private Sub BtBuscar_Click(sender As Object, e As RoutedEventArgs)
        ObtieneAmortizacionesRecibosAsync(bd)
    End Sub

    Public Async Sub ObtieneAmortizacionesRecibosAsync(ByVal bd As gestionseltefenEntities, Optional ByVal Background As Boolean = False)
        Try
            Dim l As New List(Of bdGestionSeltefen.ve_amortizacionrecibos)
            Dim FechaInicio As Date? = Nothing
            Dim FechaFin As Date? = Nothing
            ' Filter values are read here before any Task.Run, because WPF controls may only be
            ' touched from the UI thread.
            If deFechaInicio.EditValue IsNot Nothing Then FechaInicio = CType(deFechaInicio.EditValue, Date?)
            If deFechaFin.EditValue IsNot Nothing Then FechaFin = CType(deFechaFin.EditValue, Date?)
            Dim Todos As Boolean? = cbIncluirTodos.IsChecked
            Dim TextoBusqueda As String = teBusqueda.Text.Trim

            ' The background path disables the whole container while the query runs off the UI
            ' thread, blocking input until the Finally block re-enables it.
            If Background Then
                ContenedorAplicacion.IsEnabled = False
                Await Task.Run(Sub()
                                   l = ObtieneAmortizacionesRecibos(Background, FechaInicio, FechaFin, Todos.Value, TextoBusqueda)
                               End Sub)
            Else
                ' The foreground path runs the query on the UI thread, showing the splash only if
                ' one isn't already open.
                If Not DXSplashScreen.IsActive Then DXSplashScreen.Show(Of SplashScreenJalberen)()
                DXSplashScreen.SetState("Buscando Amortizaciones ...")
                l = ObtieneAmortizacionesRecibos(Background, FechaInicio, FechaFin, Todos.Value, TextoBusqueda)
            End If

            ' The same list feeds both the grid and the control's DataContext, so bindings outside
            ' the grid see the loaded rows.
            gc.ItemsSource = l
            Me.DataContext = l
        Catch ex As Exception
            If DXSplashScreen.IsActive Then DXSplashScreen.Close()
            DXMessageBox.Show(ex.Message, "Error")
        Finally
            ' Runs on success and on error, so the container is never left disabled and the splash
            ' never left open.
            ContenedorAplicacion.IsEnabled = True
            If DXSplashScreen.IsActive Then DXSplashScreen.Close()
        End Try
    End Sub

End Class
