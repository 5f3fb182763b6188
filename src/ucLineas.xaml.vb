Imports System.Data.Objects
Imports DevExpress.Xpf.Grid
Imports tsWPF
Imports bdGestionSeltefen

Public Class ucLineas
    Inherits tsUserControl
    Dim bd As gestionseltefenEntities


    Public Sub New()
        ' Llamada necesaria para el diseñador.
        InitializeComponent()

        ' Agregue cualquier inicialización después de la llamada a InitializeComponent().

    End Sub
    Public Overrides ReadOnly Property idRegistroAplicacionActual As String
        Get
            Return "Lineas"
        End Get
    End Property
    Public Overrides ReadOnly Property DescripcionRegistro As String
        Get
            Return "Lineas"
        End Get
    End Property
    Public Overrides ReadOnly Property NombreTablaBase As String
        Get
            Return "planeslineas"
        End Get
    End Property
    Public Overrides Sub EstableceDataContextSecundarios(Optional ByVal Background As Boolean = False)

    End Sub
    Public Overrides Sub EstableceTitulo()
        'Establecemos el título de la ventana, si por cualquier razón se cambia en función del contenido cargado, se puede hacer aquí.
        docpanel.Caption = "Lineas"
    End Sub
    Public Overrides Sub Cargado()
        'Código que se ejecutará tras la carga (y visualización) del contenido
    End Sub
    Public Overrides Function EstableceDCPrincipal(Optional ByVal Background As Boolean = False, Optional ByVal FuerzaNuevo As Boolean = False, Optional ByVal Refrescar As Boolean = False) As Comun.EstadosAplicacion
        ' Any exception during loading closes the splash and shows only its message, and no state
        ' is returned explicitly.
        Try
            ' Background loads neither show nor close the splash, but the Catch block closes any
            ' active splash either way.
            If Not Background Then
                ' An already active splash is reused, and only its text changes.
                If Not DevExpress.Xpf.Core.DXSplashScreen.IsActive Then
                    DevExpress.Xpf.Core.DXSplashScreen.Show(Of tsWPF.SplashScreenJalberen)(startupLocation:=System.Windows.WindowStartupLocation.CenterScreen)
                End If
                DevExpress.Xpf.Core.DXSplashScreen.SetState("Cargando Líneas ...")
            End If

            ' The whole table is loaded into memory, highest planLinea first. The grid and the
            ' DataContext share this same list.
            Dim l = (From x In bd.planeslineas Order By x.planLinea Descending).ToList

            If Not Background Then
                If DevExpress.Xpf.Core.DXSplashScreen.IsActive Then
                    DevExpress.Xpf.Core.DXSplashScreen.Close()
                End If
            End If
            Me.DataContext = l
            gc.ItemsSource = l
        Catch ex As Exception
            If DevExpress.Xpf.Core.DXSplashScreen.IsActive Then
                DevExpress.Xpf.Core.DXSplashScreen.Close()
            End If
            DevExpress.Xpf.Core.DXMessageBox.Show(ex.Message, "Error")
        End Try
    End Function
    Public Overrides Function ObtieneBD() As Object
        'Este codigo debe ir en cada contenedor al incio Modulo.Nuevo()
        bd = gestionseltefenEntities.NuevoContexto(False, False, True, Nothing, True, Nothing)
        Return bd
    End Function


    ''' <summary>
    ''' Unlike the detail screen, Eliminar is left as the permissions return it.
    ''' </summary>
    Public Overrides Function ObtienePermisos() As tsWPF.Permisos
        'Este codigo debe ir en cada contenedor al incio Modulo.Nuevo()
        Return Utilidades.ObtienePermisos(bd, "AP.SEG-AGRARIOS", Utilidades.dsc.idUsuario)
    End Function

    Private Sub cbIncluirTodos_Cambiado(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs)
        EstableceDCPrincipal(False)
    End Sub

    Private Sub ucLineas_Enlazar(ByVal Celda As EditGridCellData, ByVal Defecto As Boolean) Handles Me.Enlazar
        'No es necesario si conseguimos mediante binding que el valor efectivo del link responda a los cambios del valor de formula.
        Dim idPlanLineas As Integer = gc.CurrentItem.idPlanLineas
        FuncionesDinamicas.AbrirAp(New GestionSeltefen.ucLinea(idLinea:=idPlanLineas), "")

    End Sub


    Private Sub ucLineas_BotonNuevoPulsado() Handles Me.BotonNuevoPulsado
        ' No key is passed, so the detail screen opens in the Nuevo state.
        FuncionesDinamicas.AbrirAp(New GestionSeltefen.ucLinea, "")
    End Sub
End Class
