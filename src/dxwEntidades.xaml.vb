' Modal picker over the entity view that returns the selected idEntidad. The constructor takes the
' data context and flags. With SoloTalleres, the list is limited to workshop rows and the birth
' date column is dropped. Loading shows a splash screen, fills the grid and focuses its search
' box. Accepting by button or double click stores the id and closes with a True result.
Imports System.Windows
Imports System.Windows.Input
Imports DevExpress.Xpf.Grid
Imports DevExpress.Xpf.Core
Imports tsWPF
Imports bdGestionSeltefen

Public Class dxwEntidades
    ''' <summary>
    ''' Only meaningful when the dialog closed with a True result; otherwise it keeps its default of
    ''' 0.
    ''' </summary>
    Friend idEntidad As Integer  'Resultado
    Friend _bd As gestionseltefenEntities
    Public Sub New(bd As gestionseltefenEntities, Optional SoloTalleres As Boolean = False, Optional EsProveedor As Boolean = False)
        InitializeComponent()

        _bd = bd
        _EsProveedor = EsProveedor
        _SoloTalleres = SoloTalleres

        If SoloTalleres Then
            ' Removed once here, so the column stays absent for the life of this window instance.
            gc.Columns.Remove(gcFechaNacimiento)
        End If

    End Sub
    Private _SoloTalleres As Boolean
    Private _EsProveedor As Boolean
    Private Sub btAceptar_Click(sender As Object, e As RoutedEventArgs)
        If gc.CurrentItem IsNot Nothing Then
            Me.idEntidad = CType(gc.CurrentItem, ve_entidades).idEntidad
            Me.DialogResult = True
            Me.Close()
        End If
    End Sub
    Private Sub btCancelar_Click(sender As Object, e As RoutedEventArgs)
        Me.DialogResult = False
        Me.Close()
    End Sub

    Private Sub dxwEntidades_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        Try
            ' Shows the splash only if none is active, so an existing one is reused and the
            ' Finally block closes whichever is open.
            If Not DXSplashScreen.IsActive Then DXSplashScreen.Show(Of SplashScreenJalberen)(WindowStartupLocation.CenterScreen, Nothing, SplashScreenClosingMode.Default)
            DXSplashScreen.SetState("Cargando Datos ...")

            Dim l As List(Of ve_entidades)
            ' The workshop filter is applied with Where on the EsTaller flag before ToList;
            ' otherwise every row returned is listed.
            If _SoloTalleres Then l = _bd.Obtiene_ve_entidades.Where(Function(x) x.EsTaller).ToList Else l = _bd.Obtiene_ve_entidades.ToList

            Me.gc.ItemsSource = l

            Me.tv.SearchControl.Focus()

        Catch ex As Exception
            FuncionesDinamicas.ErrorNoControladoAp("dxwEntidades_Loaded", ex)
            DXMessageBox.Show(ex.Message, "Error")
        Finally
            If DXSplashScreen.IsActive Then DXSplashScreen.Close()
        End Try
    End Sub
    Private Sub dxw_PreviewKeyDown(sender As Object, e As KeyEventArgs) Handles Me.PreviewKeyDown
    End Sub
    Private Sub tv_MouseDoubleClick(sender As Object, e As MouseButtonEventArgs) Handles tv.MouseDoubleClick
        ' Double click accepts the current row; the accept handler does not read the Nothing
        ' arguments.
        btAceptar_Click(Nothing, Nothing)
    End Sub
End Class
