' Lists SEPA receipt groupings in a grid, filtered by free search text and an optional date range,
' and opens a detail view for a new or chosen grouping. The hosting base class gets the entity
' context from ObtieneBD, which stores it in bd, and ObtienePermisos and every query then use that
' field. Loads run through ObtieneAgrupacionesRecibosSEPAAsync, either on a worker task when
' EstableceDCPrincipal asks for a background load or refresh, or in the foreground behind a splash
' screen from the search button. The synchronous query builds the filter, orders by date
' descending and hands the list back to be bound to the grid.
Imports bdGestionSeltefen
Imports DevExpress.Data
Imports DevExpress.Xpf.Core
Imports DevExpress.Xpf.Docking
Imports DevExpress.Xpf.Grid
Imports DevExpress.XtraPrinting
Imports DevExpress.XtraPrinting.Native
Imports System.Collections.Generic
Imports System.ComponentModel
Imports System.Drawing.Printing
Imports System.Linq.Dynamic
Imports System.Windows
Imports System.Windows.Controls
Imports tsl5
Imports tsWPF
Imports Utilida = bdGestionSeltefen.Utilidades

Public Class ucAgrupacionesRecibosSEPA
    Inherits tsUserControl


    ''' <summary>
    ''' Set only by ObtieneBD, so ObtieneBD must run before ObtienePermisos or any search.
    ''' </summary>
    Private bd As gestionseltefenEntities

    Sub New()
        ' Llamada necesaria para el diseñador.
        InitializeComponent()
        ' Agregue cualquier inicialización después de la llamada a InitializeComponent().

    End Sub

    Private Sub Nuevo() Handles Me.BotonNuevoPulsado
        ' Passes Nothing where ap_Enlazar passes a positive grouping id.
        AbrirAp(New ucDetallesAgrupacionesRecibosSEPA(Nothing), "")

    End Sub
    Public Overrides Sub Cargado()
        ContenedorAplicacion.btGuardar.IsVisible = False
        ContenedorAplicacion.siEstado.IsVisible = False

        ' Hands this grid to the base class as its search grid.
        GridBusqueda = gcAgrupacionesRecibosSEPA

    End Sub

    Public Overrides Function EstableceDCPrincipal(Optional Background As Boolean = False, Optional FuerzaNuevo As Boolean = False,
                                            Optional Refrescar As Boolean = False) As Comun.EstadosAplicacion
        Try

            ' With neither flag set, nothing is loaded and the grid keeps its current rows.
            If Background = True Or Refrescar = True Then
                ' Async Sub is not awaited, so the state is returned before the rows arrive, and
                ' load errors are shown by that method rather than raised here.
                ObtieneAgrupacionesRecibosSEPAAsync(bd, Background)
            End If
            Return Comun.EstadosAplicacion.EnEdicion
        Catch ex As Exception
            ' Rewraps with the same message and keeps the original as the inner exception.
            Throw New System.Exception(ex.Message, ex)

        End Try

    End Function

    Public Overrides Sub EstableceDataContextSecundarios(Optional Background As Boolean = False)
    End Sub

    Public Overrides Sub EstableceTitulo()
        docpanel.Caption = "Agrupaciones Recibos SEPA"

    End Sub

    Public Overrides ReadOnly Property idRegistroAplicacionActual As String
        Get
            Return "AgrupacionesRecibosSEPA"
        End Get
    End Property

    Public Overrides ReadOnly Property NombreTablaBase As String
        Get
            Return "agrupacionrecibossepa"
        End Get
    End Property

    Public Overrides ReadOnly Property DescripcionRegistro As String
        Get
            Return "agrupacionrecibossepa"

        End Get
    End Property

    Public Overrides Function ObtieneBD() As Object
        bd = gestionseltefenEntities.NuevoContexto(False, False, True, Nothing, True, Nothing)
        Return bd

    End Function

    Public Overrides Function ObtienePermisos() As tsWPF.Permisos
        Return Utilida.ObtienePermisos(bd, "AP.CONTABILIDAD", Utilida.dsc.idUsuario)

    End Function

    ''' <summary>
    ''' Only a click on the id column reacts, and only when the current row has a positive id.
    ''' </summary>
    Private Sub ap_Enlazar(ByVal Celda As EditGridCellData, ByVal Defecto As Boolean) Handles Me.Enlazar
        Dim x As agrupacionrecibossepa
        x = gcAgrupacionesRecibosSEPA.CurrentItem

        Select Case Celda.Column.FieldName.ToLower
            Case "idagrupacionrecibossepa"
                Dim i As Integer = CType(gcAgrupacionesRecibosSEPA.CurrentItem, agrupacionrecibossepa).idagrupacionrecibossepa
                If i > 0 Then
                    Dim ccf As New ucDetallesAgrupacionesRecibosSEPA(i)
                    AbrirAp(ccf, "")
                End If

        End Select


    End Sub

    Function ObtieneAgrupacionesRecibosSEPA(ByRef DataContext As Object, Byval TextoBusqueda As String, FechaInicio as Nullable(of DateTime), FechaFin as Nullable(of DateTime)) As List(Of agrupacionrecibossepa)
        ' Placeholder only; each attempt inside the loop rebuilds r from scratch.
        Dim r = (From c In bd.agrupacionrecibossepa Select c)

        Dim l As New List(Of agrupacionrecibossepa)

        Dim intentos As Integer = 0

        ' The query gets up to four attempts. After the fourth failure the error is passed on
        ' to the caller, whose error box shows it.
        Do While True

            Try
                If TextoBusqueda <> "" Then
                    Dim parametros(0) As Object
                    Dim colv() As String = {""}
                    Dim expresion As String = tsWPF.Utilidades.Varias.GeneraExpresionBusqueda(TextoBusqueda, Nothing, colv, Nothing, Nothing, "and")

                    ' Dynamic LINQ filter built from a string expression generated from the search
                    ' text.
                    r = bd.agrupacionrecibossepa.Where(expresion, parametros)

                Else
                    r = bd.agrupacionrecibossepa.AsQueryable

                End If

                If FechaInicio.HasValue Then
                    r = r.Where(Function(x) x.Fecha >= FechaInicio.Value)
                End If
                If FechaFin.HasValue Then
                    ' The end date becomes an exclusive bound one day later, so for end day D
                    ' every row dated before midnight starting D+1 is kept, including times late
                    ' on D.
                    Dim finExclusivo As DateTime = FechaFin.Value.AddDays(1)
                    r = r.Where(Function(x) x.Fecha < finExclusivo)
                End If

                ' ToList runs the query; a failure here is what triggers another attempt.
                l = r.OrderByDescending(Function(x) x.Fecha).ToList


            Catch ex As Exception
                intentos += 1
                If intentos > 3 Then
                    Throw
                Else
                    Continue Do
                End If
            End Try

            Exit Do
        Loop

        Return l

    End Function

    Public Async Sub ObtieneAgrupacionesRecibosSEPAAsync(bd As gestionseltefenEntities, Background As Boolean)
        Try
            Dim l As New List(Of agrupacionrecibossepa)
            Dim TextoBusqueda As String = Extensiones.ObjetExtensions.ObjetoNothingAVacio(teBusqueda.EditValue)
            ' Empty editors give Nothing, which leaves that side of the range open.
            Dim FechaInicio As Nullable(Of DateTime) = CType(teFechaInicio.EditValue, Nullable(Of DateTime))
            Dim FechaFin As Nullable(Of DateTime) = CType(teFechaFin.EditValue, Nullable(Of DateTime))

            If Background Then
                ' Blocks the container while the worker runs; the Finally block re-enables it on
                ' both success and error.
                ContenedorAplicacion.IsEnabled = False
                ' The query runs off the UI thread; after Await, execution resumes on the UI
                ' thread, so the grid can be set below.
                Await Task.Run(Sub()
                                   l = ObtieneAgrupacionesRecibosSEPA(bd, TextoBusqueda, FechaInicio, FechaFin)
                               End Sub)
            Else
                ' Reuses a splash that is already open instead of opening a second one.
                If Not DXSplashScreen.IsActive Then DXSplashScreen.Show(Of SplashScreenJalberen)(WindowStartupLocation.CenterScreen, Nothing, SplashScreenClosingMode.Default)
                DXSplashScreen.SetState("Buscando Agrupaciones recibos SEPA ...")
                l = ObtieneAgrupacionesRecibosSEPA(bd, TextoBusqueda, FechaInicio, FechaFin)
            End If

            ' The same list serves as both grid source and control data context.
            gcAgrupacionesRecibosSEPA.ItemsSource = l
            DataContext = l

        Catch ex As Exception
            ' Closed before the message box so the splash does not stay over it; Finally checks
            ' IsActive again, so it is not closed twice.
            If DXSplashScreen.IsActive Then DXSplashScreen.Close()
            DXMessageBox.Show(ex.Message, "Error")
        Finally
            ContenedorAplicacion.IsEnabled = True
            If DXSplashScreen.IsActive Then DXSplashScreen.Close()
        End Try

    End Sub

    Private Sub BtBuscar_Click(sender As Object, e As RoutedEventArgs)
        ObtieneAgrupacionesRecibosSEPAAsync(bd, False)

    End Sub

    Private Sub ucAgrupacionesRecibosSEPA_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        ' Selecting the text lets typing replace the previous search at once.
        teBusqueda.SelectAll()

    End Sub

    ''' <summary>
    ''' Fills only empty bounds: the end becomes today and the start becomes January 1 of the
    ''' current year, leaving dates already typed in place.
    ''' </summary>
    Private Sub cbIncluirTodos_Checked(sender As Object, e As RoutedEventArgs)
        Dim hoy = DateTime.Today
        If teFechaFin.EditValue Is Nothing Then
            teFechaFin.EditValue = hoy
        End If
        If teFechaInicio.EditValue Is Nothing Then
            teFechaInicio.EditValue = New Date(hoy.Year, 1, 1)

        End If
    End Sub

End Class
