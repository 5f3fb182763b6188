' Shows a searchable grid of companies from a gestionseltefenEntities context and plugs into the
' tsUserControl host through overridden properties and hooks. ObtieneBD creates the context kept
' in bd, which the query, permission and export code all read, so it has to run before them.
' EstableceDCPrincipal and the search button both go through ObtieneCompaniasAsync, which reads
' the search box, runs ObtieneCompanias on a worker thread with the host disabled or on the UI
' thread under a splash screen, and binds the list to the grid. Linking a row opens ucCompania,
' and action 1 exports commission percentages by ramo to Excel.
Imports System.Windows
Imports System.Windows.Documents
Imports System.Linq.Dynamic
Imports DevExpress.Docs
Imports DevExpress.Office.Utils
Imports DevExpress.Spreadsheet
Imports DevExpress.XtraExport
Imports bdGestionSeltefen
Imports tsWPF

Public Class ucCompanias
    Inherits tsUserControl

    ''' <summary>
    ''' Set only by ObtieneBD; it stays Nothing until then.
    ''' </summary>
    Dim bd As gestionseltefenEntities

    Public Overrides ReadOnly Property idRegistroAplicacionActual As String
        Get
            Return "Companias"
        End Get
    End Property

    Public Overrides ReadOnly Property DescripcionRegistro As String
        Get
            Return "Compañias"
        End Get
    End Property

    Public Overrides ReadOnly Property NombreTablaBase As String
        Get
            Return "companias"
        End Get
    End Property

    ''' <summary>
    ''' The body is empty, so calling this loads nothing.
    ''' </summary>
    Public Overrides Sub EstableceDataContextSecundarios(Optional Background As Boolean = False)

    End Sub

    Public Overrides Sub EstableceTitulo()
        docpanel.Caption = "Compañías"
    End Sub

    Public Overrides Sub Cargado()
    End Sub

    Public Overrides Function EstableceDCPrincipal(Optional Background As Boolean = False, Optional FuerzaNuevo As Boolean = False, Optional Refrescar As Boolean = False) As Comun.EstadosAplicacion
        Try
            ' A query starts only when Background or Refrescar is set. The async call is not
            ' awaited, so ControlVisible can be returned while the list is still loading.
            If Background Or Refrescar Then
                ObtieneCompaniasAsync(bd, Background)
            End If
            ' The action list is built only when the shared combo has no source yet. An existing
            ' source is left untouched.
            If ContenedorAplicacion.cbAcciones.ItemsSource Is Nothing Then
                Dim lst As New List(Of Accion)
                lst.Add(New Accion With {.idAccion = 1, .Descripcion = "GENERA LISTADO COMISIONES POR RAMOS EN EXCEL"})
                ContenedorAplicacion.cbAcciones.ItemsSource = lst
                ContenedorAplicacion.beAcciones.EditValue = lst.First.idAccion
            End If

            Return Comun.EstadosAplicacion.ControlVisible
        Catch ex As Exception
            If DevExpress.Xpf.Core.DXSplashScreen.IsActive Then DevExpress.Xpf.Core.DXSplashScreen.Close()
            DevExpress.Xpf.Core.DXMessageBox.Show(ex.Message, "Error")
        End Try
        Return Comun.EstadosAplicacion.ControlVisible
    End Function


    ''' <summary>
    ''' DataContext and BackGround are not read here. The query always uses the bd field.
    ''' </summary>
    Function ObtieneCompanias(ByRef DataContext As Object, BackGround As Boolean, TextoBusqueda As String) As List(Of bdGestionSeltefen.companias)
        Dim intentos As Integer = 0
        Dim df As New List(Of companias)
nuevo:
        Try
            Dim params(0) As Object

            ' Non-empty text becomes a dynamic LINQ predicate over Nombre, CIF and Codigo. Empty
            ' text loads every row.
            If TextoBusqueda <> "" Then

                Dim sBusqueda As String
                Dim campostext() As String = New String() {"Nombre", "CIF", "Codigo"}
                sBusqueda = tsWPF.Utilidades.Varias.GeneraExpresionBusqueda(TextoBusqueda, campostext:=campostext)

                df = bd.companias.Where(sBusqueda, params).ToList()
            Else
                df = bd.companias.ToList
            End If

        Catch ex As Exception
            intentos += 1
            ' intentos counts failures, so the first attempt plus three retries run before the
            ' exception is rethrown to the caller.
            If intentos > 3 Then
                Throw
            Else
                ' Each retry reruns the same query on the same context straight away, with no
                ' pause between attempts.
                GoTo nuevo
            End If
        End Try
        Return df
    End Function

    Public Overrides Function ObtieneBD() As Object
        bd = gestionseltefenEntities.NuevoContexto
        Return bd
    End Function


    Public Overrides Function ObtienePermisos() As tsWPF.Permisos
        Return bdGestionSeltefen.Utilidades.ObtienePermisos(bd, "AP.COMPANIAS", bdGestionSeltefen.Utilidades.dsc.idUsuario)
    End Function

    Private Sub uccompanias_Enlazar(Celda As DevExpress.Xpf.Grid.EditGridCellData, Defecto As Boolean) Handles Me.Enlazar
        ' A row must be current. If CurrentItem is Nothing, reading idCompania throws.
        Dim idCompania = DirectCast(gc.CurrentItem, companias).idCompania
        AbrirAp(New ucCompania(idCompania))
    End Sub

    Private Sub BtBuscar_Click(sender As Object, e As RoutedEventArgs)
        ObtieneCompaniasAsync(bd, False)
    End Sub


    Private Sub ucCompanias_EjecutarAccion(sender As Object, e As DevExpress.Xpf.Bars.ItemClickEventArgs, idAccion As Integer) Handles Me.EjecutarAccion


        Select Case idAccion

            Case 1

                ' Only companies with no FechaBaja are included, with one row per commission
                ' record. The query is deferred until ToList runs on the next lines.
                Dim l1 = (From x In bd.comisionescompanias Where x.companias.FechaBaja Is Nothing Select Compañía = x.companias.Nombre, Ramo = x.ramos.Descripcion, PorcentajeEmision = x.PorcentajeComisionEmision, PorcentajeCartera = x.PorcentajeComisionCartera, PorcentajeEmisionAgente = x.PorcentajeComisionEmisionAgente)
                ' The listing is written as xlsx in the temporary folder and opened, as ucPolizasSG's Excel actions do.
                Dim archivo As String = tsl5.Utilidades.ObtieneFicheroNoExistente(Comun.RutaTemporal, "ComisionesPorRamos-" & Now.ToString("yyyy-MM-dd"), "xlsx")
                IO.File.WriteAllBytes(archivo, tsWPF.Utilidades.Varias.IEnumerableAExcel(l1.ToList))
                ' Opens the file with whatever application the shell associates with xlsx.
                Process.Start(archivo)

        End Select
    End Sub


    Private Sub ucCompanias_BotonNuevoPulsado() Handles Me.BotonNuevoPulsado
        AbrirAp(New ucCompania)
    End Sub

    ''' <summary>
    ''' Async Sub cannot be awaited by callers, so every error is caught and reported inside. The bd
    ''' parameter shadows the field.
    ''' </summary>
    Public Async Sub ObtieneCompaniasAsync(bd As gestionseltefenEntities, Background As Boolean)
        Try
            Dim df As New List(Of companias)
            ' The text is read on the UI thread before Task.Run, because the worker thread cannot
            ' touch teBusqueda.
            Dim TextoBusqueda As String = teBusqueda.Text.Trim()
            If Background Then
                ' The host stays disabled during the background load. Finally re-enables it on
                ' every path.
                ContenedorAplicacion.IsEnabled = False
                Await Task.Run(Sub()
                                   df = ObtieneCompanias(bd, Background, TextoBusqueda)
                               End Sub)
            Else
                If Not DevExpress.Xpf.Core.DXSplashScreen.IsActive Then DevExpress.Xpf.Core.DXSplashScreen.Show(Of SplashScreenJalberen)(WindowStartupLocation.CenterScreen, Nothing, DevExpress.Xpf.Core.SplashScreenClosingMode.Default)
                DevExpress.Xpf.Core.DXSplashScreen.SetState("Buscando Compañías ...")
                ' This path runs synchronously on the UI thread, so the splash stays up until
                ' Finally closes it.
                df = ObtieneCompanias(bd, Background, TextoBusqueda)
            End If
            ' After Await, execution resumes on the WPF UI thread, which is what allows the grid
            ' and DataContext to be set here.
            gc.ItemsSource = df
            Me.DataContext = df
        Catch ex As Exception
            If DevExpress.Xpf.Core.DXSplashScreen.IsActive Then DevExpress.Xpf.Core.DXSplashScreen.Close()
            DevExpress.Xpf.Core.DXMessageBox.Show(ex.Message, "Error")
        Finally
            ContenedorAplicacion.IsEnabled = True
            If DevExpress.Xpf.Core.DXSplashScreen.IsActive Then DevExpress.Xpf.Core.DXSplashScreen.Close()
        End Try
    End Sub

End Class
