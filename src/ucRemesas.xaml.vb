' Shows a read-only grid of remittance records, filtered by a date range. ObtieneBD creates the
' context held in bd, which the query, the permission lookup and the cell links all read, so it
' has to run before them. EstableceDCPrincipal resets the date editors and may call
' ObtieneRemesasAsync, which reads those editors, runs ObtieneRemesas and binds the result to the
' grid and DataContext. Clicking a linked cell opens the remittance, its journal entry, or the
' stored file.
Imports System.Windows
Imports bdGestionSeltefen
Imports DevExpress.Xpf.Core
Imports tsWPF

Public Class ucRemesas
    Private bd As gestionseltefenEntities

    Public Overrides ReadOnly Property idRegistroAplicacionActual As String
        Get
            Return "Remesas"
        End Get
    End Property
    Public Overrides ReadOnly Property DescripcionRegistro As String
        Get
            Return "Remesas"
        End Get
    End Property

    Public Overrides ReadOnly Property NombreTablaBase As String
        Get
            Return "remesas"
        End Get
    End Property

    Public Overrides Sub EstableceDataContextSecundarios(Optional Background As Boolean = False)

    End Sub

    Public Overrides Sub EstableceTitulo()
        docpanel.Caption = "Remesas"
    End Sub
    Public Overrides Sub Cargado()
        AgregaTodosCampos(Me.gc, GetType(remesas), False, True)
        HabilitarRefresco = True
    End Sub

    Dim _CamposBusquedaAlfabeticos() As String = {"IBAN"}
    Dim _CamposBusquedaNumericos() As String = {"Asientos.Importe"}

    Sub New()
        InitializeComponent()
    End Sub

    ''' <summary>
    ''' Null dates skip that filter, and both bounds are inclusive. In the foreground the first
    ''' failure is rethrown, wrapped. In the background each failure raises intentos, and the fourth
    ''' one throws, so a query gets at most four attempts.
    ''' </summary>
    Function ObtieneRemesas(BackGround As Boolean, FechaInicio As Date?, FechaFin As Date?) As List(Of remesas)
        Dim i As List(Of remesas) = Nothing
        Dim intentos As Integer = 0
        Do
            Try
                Dim q As IQueryable(Of remesas) = Nothing
                q = bd.remesas.AsQueryable
                If FechaInicio.HasValue Then
                    ' The value is copied to a plain Date so the predicate compares non-nullable
                    ' values.
                    Dim fechaDesde As Date = FechaInicio.Value
                    q = q.Where(Function(x) x.Fecha >= fechaDesde)
                End If
                If FechaFin.HasValue Then
                    Dim fechaHasta As Date = FechaFin.Value
                    q = q.Where(Function(x) x.Fecha <= fechaHasta)
                End If

                ' Newest remittance dates come first.
                i = q.OrderByDescending(Function(x) x.Fecha).ThenByDescending(Function(x) x.Fecha).ToList
                Exit Do
            Catch ex As Exception
                If Not BackGround Then
                    Throw New Exception(ex.Message, ex)
                End If
                intentos += 1
                If intentos > 3 Then
                    Throw New Exception(ex.Message, ex)
                End If
            End Try
        Loop
        Return i
    End Function


    Public Overrides Function EstableceDCPrincipal(Optional Background As Boolean = False, Optional FuerzaNuevo As Boolean = False, Optional Refrescar As Boolean = False) As tsWPF.Comun.EstadosAplicacion
        ' The start keeps the current time of day, while the end is today at midnight. At 10:30 on
        ' the 15th, the range runs from 10:30 on the previous month's 15th to 00:00 today.
        teFechaInicio.EditValue = Now.AddMonths(-1)
        teFechaFin.EditValue = New Date(Now.Year, Now.Month, Now.Day)
        ' Records load only on an explicit refresh, or on a background pass over a grid already
        ' bound. Otherwise the grid stays empty until the search button is pressed.
        If (Background = True AndAlso gc.ItemsSource IsNot Nothing) Or Refrescar = True Then
            ObtieneRemesasAsync(bd, Background)
        End If
        Return tsWPF.Comun.EstadosAplicacion.SoloLectura
    End Function

    Public Overrides Function ObtieneBD() As Object
        bd = gestionseltefenEntities.NuevoContexto(False, False, True, Nothing, True, Nothing)
        Return bd
    End Function


    Public Overrides Function ObtienePermisos() As tsWPF.Permisos
        ' Permissions come from the "AP.ADMINISTRATIVOS" entry for the current user. Delete,
        ' create and modify are then forced off to match the read-only state returned above.
        Dim p As tsWPF.Permisos = bdGestionSeltefen.Utilidades.ObtienePermisos(bd, "AP.ADMINISTRATIVOS", bdGestionSeltefen.Utilidades.dsc.idUsuario)
        p.Eliminar = False
        p.Nuevos = False
        p.Modificar = False
        Return p
    End Function

    Dim remesa As remesas
    ''' <summary>
    ''' The ids come from the grid's current row, not from the clicked cell's own value.
    ''' </summary>
    Private Sub ucRemesas_Enlazar(Celda As DevExpress.Xpf.Grid.EditGridCellData, Defecto As Boolean) Handles Me.Enlazar
        remesa = gc.CurrentItem
        Select Case Celda.Column.FieldName.ToLower
            Case "idremesa"
                Dim idRemesa As Integer = remesa.idRemesa
                AbrirAp(New ucRemesa(idRemesa), OtrosParametros)
            Case "idasiento"
                Dim idAsiento As Integer = remesa.idAsiento
                AbrirAp(New ucDiario(idAsiento), OtrosParametros)
            Case "ficheros.nombrefichero"
                Dim idFicheroRemesa As Integer = remesa.idFichero
                ' First throws if no file row matches, and the exception is not caught here.
                Dim f = (From x In bd.ficheros Where x.idFichero = idFicheroRemesa).First
                ' The file keeps its original base name but gets an xml extension, and a path not
                ' yet used under RutaTemporal is chosen so no existing file is overwritten.
                Dim rut = tsl5.Utilidades.ObtieneFicheroNoExistente(RutaTemporal, IO.Path.GetFileNameWithoutExtension(f.NombreFichero), "xml")
                IO.File.WriteAllBytes(rut, f.Fichero)
                ' The file is opened with whatever program the shell associates with xml.
                Process.Start(rut)
        End Select
    End Sub

    Private Sub BtBuscar_Click(sender As Object, e As RoutedEventArgs)
        ObtieneRemesasAsync(bd, False)
    End Sub

    ''' <summary>
    ''' Being Async Sub, nothing awaits it, so every error is caught and shown here.
    ''' </summary>
    Async Sub ObtieneRemesasAsync(bd As gestionseltefenEntities, Background As Boolean)
        Try
            Dim lista As New List(Of remesas)
            Dim FechaInicio As Date? = Nothing
            Dim FechaFin As Date? = Nothing
            If teFechaInicio.EditValue IsNot Nothing Then
                FechaInicio = CType(teFechaInicio.EditValue, Date?)
            End If
            If teFechaFin.EditValue IsNot Nothing Then
                FechaFin = CType(teFechaFin.EditValue, Date?)
            End If
            If Background Then
                ' The container stays disabled while the worker thread queries, and the Finally
                ' block re-enables it on both paths.
                Me.ContenedorAplicacion.IsEnabled = False
                Await Task.Run(Sub() lista = ObtieneRemesas(Background, FechaInicio, FechaFin))
            Else
                If Not DXSplashScreen.IsActive Then
                    DXSplashScreen.Show(Of SplashScreenJalberen)(WindowStartupLocation.CenterScreen, Nothing, SplashScreenClosingMode.Default)
                End If
                DXSplashScreen.SetState("Buscando Remesas ...")
                ' The foreground path queries synchronously on the UI thread, behind the splash
                ' screen.
                lista = ObtieneRemesas(Background, FechaInicio, FechaFin)
            End If
            gc.ItemsSource = lista
            DataContext = lista
        Catch ex As Exception
            ' The splash is closed first so it does not cover the error box.
            If DXSplashScreen.IsActive Then
                DXSplashScreen.Close()
            End If
            DXMessageBox.Show(ex.Message, "Error")
        Finally
            Me.ContenedorAplicacion.IsEnabled = True
            If DXSplashScreen.IsActive Then
                DXSplashScreen.Close()
            End If
        End Try
    End Sub

    Private Sub ucRemesas_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        ' Refresh is enabled again each time the control loads.
        HabilitarRefresco = True
    End Sub
End Class
