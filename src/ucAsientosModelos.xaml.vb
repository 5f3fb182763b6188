' Shows model journal entries in a grid and opens them for creation or editing. Loading happens in
' ObtieneAsientosAsync, started either by EstableceDCPrincipal or by the search button; it reads
' the search box and passes the text to ObtieneAsientosModelos. ObtieneAsientosModelos and
' ObtienePermisos read the field bd, which only ObtieneBD assigns, so ObtieneBD has to run first.
' A search gathers matches from entry fields, line fields and account numbers, then merges them.
Imports System.Linq.Dynamic
Imports bdGestionSeltefen
Imports DevExpress.Xpf.Core
Imports DevExpress.Xpf.Grid
Imports tsWPF

Public Class ucAsientosModelos
    Inherits tsUserControl


    ''' <summary>
    ''' Context shared by the queries and the permission lookup; ObtieneAsientosModelos queries this
    ''' field, not the context passed to ObtieneAsientosAsync.
    ''' </summary>
    Private bd As gestionseltefenEntities

    Public Overrides ReadOnly Property idRegistroAplicacionActual As String
        Get
            Return "AsientosModelos"
        End Get
    End Property

    Public Overrides ReadOnly Property DescripcionRegistro As String
        Get
            Return "Asientos Modelos"
        End Get
    End Property

    Public Sub New()
        InitializeComponent()
    End Sub

    Public Overrides ReadOnly Property NombreTablaBase As String
        Get
            Return "asientosmodelos"
        End Get
    End Property

    Public Overrides Sub EstableceDataContextSecundarios(Optional Background As Boolean = False)

    End Sub

	Public Overrides Sub EstableceTitulo()
		docpanel.Caption = "Asientos Modelos"


	End Sub

	Public Overrides Sub Cargado()

	End Sub

	''' <summary>
	''' Loads data only when Background or Refrescar is set. The async load is not awaited, so
	''' Normal is returned before the grid is filled.
	''' </summary>
	Public Overrides Function EstableceDCPrincipal(Optional Background As Boolean = False, Optional FuerzaNuevo As Boolean = False, Optional Refrescar As Boolean = False) As Comun.EstadosAplicacion

		If Background Or Refrescar Then
            ObtieneAsientosAsync(bd, Background)
        End If
        Return Comun.EstadosAplicacion.Normal
    End Function

    Public Overrides Function ObtieneBD() As Object
        bd = gestionseltefenEntities.NuevoContexto(False, False, True, Nothing, True, Nothing)
        Return bd
    End Function

    Public Overrides Function ObtienePermisos() As tsWPF.Permisos
        ' Permissions come from the "AP.CONTABILIDAD" key for the current user and are read
        ' through bd.
        Return bdGestionSeltefen.Utilidades.ObtienePermisos(bd, "AP.CONTABILIDAD", bdGestionSeltefen.Utilidades.dsc.idUsuario)
    End Function


    ''' <summary>
    ''' Retries the whole query on failure. In the foreground the first error is rethrown. In the
    ''' background the counter goes from 1 up to 4, so the fourth failure is rethrown.
    ''' </summary>
    Public Function ObtieneAsientosModelos(BackGround As Boolean, TextoBusqueda As String) As List(Of asientosmodelos)
        Dim asientosModelos As New List(Of asientosmodelos)

        Dim ris(0) As Object

        Dim reintentos As Integer
		While True

			Try
				' With no search text, every entry is returned and left unsorted.
				If TextoBusqueda = "" Then
                    asientosModelos = bd.asientosmodelos.ToList
                Else

                    'El texto de búsqueda se busca en los campos de asientos
                    Dim txtAsQuery As String = tsWPF.Utilidades.Varias.GeneraExpresionBusqueda(TextoBusqueda, {"Importe"}, {"Codigo", "Descripcion"}, Nothing, Nothing, "and")

                    Dim camposAsiento = From x In bd.asientosmodelos
                    ' An empty expression means no filter, so every entry counts as a match.
                    If txtAsQuery <> "" Then
                        asientosModelos = camposAsiento.Where(txtAsQuery, ris).ToList
                    Else
						asientosModelos = camposAsiento.ToList
					End If

                    'El texto de búsqueda se busca en los campos de apuntes
                    Dim camposBusquedaApuntes() As String = {"NumeroDocumento", "Concepto"}
                    Dim camposCuentaApuntes() As String = {"Debe", "Haber"}
                    Dim txtApQuery As String = tsWPF.Utilidades.Varias.GeneraExpresionBusqueda(TextoBusqueda, camposCuentaApuntes, camposBusquedaApuntes, Nothing, Nothing, "and")

                    ' Line matches are mapped back to their parent entries so that they can merge
                    ' with the entry matches.
                    Dim apc = bd.apuntesmodelo.Where(txtApQuery, ris)
                    Dim camposApuntes = From x In apc Select am = x.asientosmodelos
                    Dim resApuntes = camposApuntes.ToList

                    'Se unen los resultados de búsqueda de apuntes y asientos
                    Dim uni = asientosModelos.Union(resApuntes)

                    ' Only words whose length equals the final account length are taken as account
                    ' numbers. Any other word never matches here.
                    Dim cuentasBusqueda = TextoBusqueda.Split(" "c).Where(Function(x1) x1.Length = bdGestionSeltefen.cuentas.LongitudCuentaFinal).ToArray
                    Dim lapb = bd.apuntesmodelo.Where(Function(x) cuentasBusqueda.Contains(x.NumeroCuenta))
                    Dim camposApuntesByCuentas = From x In lapb Select am = x.asientosmodelos
                    Dim resApuntesbyCuentas = camposApuntesByCuentas.ToList

                    'Se unen los resultados de búsqueda de cuentas con el de apuntes y asientos
                    Dim uni2 = uni.Union(resApuntesbyCuentas)

                    ' Sorting by Descripcion applies only to search results.
                    asientosModelos = uni2.OrderBy(Function(x) x.Descripcion).ToList

                End If
            Catch ex As Exception
                If BackGround = False Then
                    Throw New Exception(ex.Message, ex)
                Else
                    reintentos += 1
                    If reintentos > 3 Then Throw New Exception(ex.Message, ex)
                End If
                ' Goes back to the top of the loop for another attempt. Only the rethrow in the
                ' Catch block ends the retries.
                Continue While
            End Try
			' Reached only after a successful query.
			Exit While
		End While

        Return asientosModelos
    End Function

    Private Sub ucAsientosModelos_BotonNuevoPulsado() Handles Me.BotonNuevoPulsado
        ' A Nothing id opens the editor for a new entry.
        FuncionesDinamicas.AbrirAp(New ucAsientoModelo(Nothing, Nothing), "")
    End Sub

    Private Sub ucAsientosModelos_Enlazar(Celda As EditGridCellData, Defecto As Boolean) Handles Me.Enlazar
		' Only the first selected row is opened, so a selection must exist.
		Dim idAsientoModelo As Integer = DirectCast(gc.SelectedItems(0), asientosmodelos).idAsientoModelo
		FuncionesDinamicas.AbrirAp(New ucAsientoModelo(idAsientoModelo, Nothing), "")
	End Sub

	Private Sub BtBuscar_Click(sender As Object, e As Windows.RoutedEventArgs)
        ObtieneAsientosAsync(bd, False)
    End Sub

    Public Async Sub ObtieneAsientosAsync(bd As gestionseltefenEntities, Background As Boolean)
        Try
            Dim asientos As New List(Of asientosmodelos)
            ' The text is read here on the UI thread, before any worker thread runs.
            Dim textoBusqueda As String = teBusqueda.Text.Trim

            ' A background load runs on a worker thread and disables the container meanwhile. A
            ' foreground load blocks the UI thread behind a splash screen.
            If Background Then
                ContenedorAplicacion.IsEnabled = False
                Await Task.Run(Sub() asientos = ObtieneAsientosModelos(Background, textoBusqueda))
            Else
                If Not DXSplashScreen.IsActive Then DXSplashScreen.Show(Of SplashScreenJalberen)()
                DXSplashScreen.SetState("Buscando Asientos Modelos ...")
                asientos = ObtieneAsientosModelos(Background, textoBusqueda)
            End If

            gc.ItemsSource = asientos
            DataContext = asientos
        Catch ex As Exception
            ' Errors are shown to the user rather than thrown, because nothing awaits an Async
            ' Sub.
            If DXSplashScreen.IsActive Then DXSplashScreen.Close()
            DXMessageBox.Show(ex.Message, "Error")
        Finally
            ' The container is re-enabled and the splash screen closed on every path.
            ContenedorAplicacion.IsEnabled = True
            If DXSplashScreen.IsActive Then DXSplashScreen.Close()
        End Try
    End Sub

End Class
