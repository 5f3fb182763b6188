' Lists the records of the tiposgestionsiniestros entity set in a grid, filtered by the text in a
' search box, and opens ucTipoGestionSiniestro for the selected row or for a new record. ObtieneBD
' creates the entity context and stores it in the bd field, which the permission check and every
' query then use, so it must run first. EstableceDCPrincipal and the search button both go through
' ObtieneTiposGestionAsync. That method reads the search text, runs ObtieneTiposGestion on a
' worker thread or under a splash screen, and binds the result to the grid and the DataContext.
Imports tsWPF
Imports tsWPF.Comun
Imports DevExpress.Xpf.Grid
Imports System.Windows
Imports System.Windows.Controls
Imports DevExpress.Xpf.Core
Imports System.Threading.Tasks
Imports tsWPF.Utilidades.Varias
Imports System.Linq.Dynamic
Imports DevExpress.Xpf.Editors
Imports bdGestionSeltefen.Utilidades

Public Class ucTiposGestionSiniestros

    Inherits tsUserControl

    ''' <summary>
    ''' Field names handed to GeneraExpresionBusqueda to build the dynamic filter; the dotted entry
    ''' is a member path into a related object, read by Dynamic LINQ.
    ''' </summary>
    Private _CamposBusquedaNumericos As String() = New String() {"idTipoGestionSiniestro"}
    Private _CamposBusquedaAlfabeticos As String() = New String() {"Codigo", "Descripcion", "enumeraciones.Descripcion"}

    ''' <summary>
    ''' Nothing until ObtieneBD assigns it; shared by the queries and by ObtienePermisos.
    ''' </summary>
    Private bd As bdGestionSeltefen.gestionseltefenEntities

    Overrides ReadOnly Property idRegistroAplicacionActual As String
        Get
            Return "TiposGestionSiniestros"
        End Get
    End Property

    Overrides ReadOnly Property DescripcionRegistro As String
        Get
            Return "Tipos gestion Siniestros"
        End Get
    End Property

    Overrides ReadOnly Property NombreTablaBase As String
        Get
            Return "tiposgestionsiniestros"
        End Get
    End Property

    Sub New()

        ' Llamada necesaria para el diseñador.
        InitializeComponent()

    End Sub

    Public Overrides Sub EstableceDataContextSecundarios(Optional Background As Boolean = False)

    End Sub

    Public Overrides Sub EstableceTitulo()
        docpanel.Caption = "Tipos Gestion Siniestros"
    End Sub

    Public Overrides Sub Cargado()

    End Sub

    Private Sub uc_Enlazar(Celda As EditGridCellData, Defecto As Boolean) Handles Me.Enlazar

        ' Takes the first selected grid row, casts it to the entity type and opens the editor for
        ' its id.
        Dim idTipoGestionSiniestro As Integer = CType(gc.SelectedItems(0), bdGestionSeltefen.tiposgestionsiniestros).idTipoGestionSiniestro
        FuncionesDinamicas.AbrirAp(New ucTipoGestionSiniestro(idTipoGestionSiniestro), "")

    End Sub

    Private Sub ucTiposGestionSiniestros_BotonNuevoPulsado() Handles Me.BotonNuevoPulsado
        FuncionesDinamicas.AbrirAp(New ucTipoGestionSiniestro(Nothing), "")
    End Sub

    Public Overrides Function EstableceDCPrincipal(Optional Background As Boolean = False, Optional FuerzaNuevo As Boolean = False, Optional Refrescar As Boolean = False) As EstadosAplicacion

        ' A plain call without either flag leaves the grid as it is; the method returns Editando
        ' in every case.
        If Background Or Refrescar Then

            ObtieneTiposGestionAsync(bd, Background)

        End If

        Return EstadosAplicacion.Editando

    End Function

    Public Function ObtieneTiposGestion(ByRef DataContext As Object, BackGround As Boolean, TextoBusqueda As String) As List(Of bdGestionSeltefen.tiposgestionsiniestros)
        ' Up to four attempts in all: each failure retries, and after the fourth failure the
        ' exception is passed on to the caller.
        Dim vecesFallo As Integer = 0
        Dim lreturn = New List(Of bdGestionSeltefen.tiposgestionsiniestros)
        Do

            Try

                ' A one-slot array, left Nothing, supplied as the positional parameters of the
                ' dynamic Where.
                Dim parametros(0) As Object

                ' An empty search text loads the whole table; otherwise the terms are combined
                ' with "and".
                If TextoBusqueda <> "" Then

                    Dim sWhere As String = GeneraExpresionBusqueda(TextoBusqueda, _CamposBusquedaNumericos, _CamposBusquedaAlfabeticos, Nothing, Nothing, "and")

                    lreturn = (From e In bd.tiposgestionsiniestros.Where(sWhere, parametros)).ToList()

                Else

                    lreturn = bd.tiposgestionsiniestros.ToList

                End If

            Catch ex As Exception

                vecesFallo = vecesFallo + 1

                If vecesFallo > 3 Then

                    Throw

                Else

                    Continue Do

                End If

            End Try

            ' Reached only after a successful query, since every failure either continues or
            ' rethrows.
            Exit Do

        Loop

        Return lreturn

    End Function

    Public Overrides Function ObtieneBD() As Object
        bd = bdGestionSeltefen.gestionseltefenEntities.NuevoContexto(False, False, True, Nothing, True, Nothing)
        Return bd
    End Function

    Public Overrides Function ObtienePermisos() As Permisos
        Return bdGestionSeltefen.Utilidades.ObtienePermisos(bd, "AP.SINIESTROS-SG", dsc.idUsuario)
    End Function

    Private Sub BtBuscar_Click(sender As Object, e As RoutedEventArgs)

        ' A button search takes the foreground path, under the splash screen.
        ObtieneTiposGestionAsync(bd, False)

    End Sub


    ''' <summary>
    ''' Async Sub gives callers nothing to await, so every error is caught and shown here instead of
    ''' being passed upward.
    ''' </summary>
    Public Async Sub ObtieneTiposGestionAsync(bd As bdGestionSeltefen.gestionseltefenEntities, Background As Boolean)

        Try

            Dim lTiposGestion = New List(Of bdGestionSeltefen.tiposgestionsiniestros)
            ' Read on the UI thread before any Task.Run, because the worker lambda may not touch
            ' the TextBox.
            Dim TextoBusqueda As String = teBusqueda.Text.Trim

            If Background Then

                ' The container stays disabled while the worker runs; Finally enables it again.
                ContenedorAplicacion.IsEnabled = False
                ' After the Await, execution resumes on the UI context, so the grid assignment
                ' below is allowed.
                Await Task.Run(Sub() lTiposGestion = ObtieneTiposGestion(bd, Background, TextoBusqueda))

            Else

                If Not DXSplashScreen.IsActive Then

                    DXSplashScreen.Show(Of SplashScreenJalberen)(WindowStartupLocation.CenterScreen)

                End If

                DXSplashScreen.SetState("Buscando Compañías ...")

                ' The query runs synchronously on the UI thread while the splash is shown.
                lTiposGestion = ObtieneTiposGestion(bd, Background, TextoBusqueda)

            End If

            ' When every attempt failed the exception reaches the Catch block below and is reported.
            gc.ItemsSource = lTiposGestion

            DataContext = lTiposGestion

        Catch ex As Exception
            ' The splash is closed before the message box so it does not stay over it; the
            ' IsActive check in Finally then skips a second close.
            If DXSplashScreen.IsActive Then

                DXSplashScreen.Close()

            End If
            DXMessageBox.Show(ex.Message, "Error")

        Finally

            ContenedorAplicacion.IsEnabled = True

            If DXSplashScreen.IsActive Then

                DXSplashScreen.Close()

            End If

        End Try

    End Sub

End Class
