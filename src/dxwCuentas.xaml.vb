Imports DevExpress.Xpf.Core
Imports System.Windows
Imports System.Windows.Input

''' <summary>
''' Picker window for one account of a given fiscal year, which the constructor fixes; after
''' DialogResult True the caller reads the choice from idCuenta.
''' </summary>
Public Class dxwCuentas

    Private _bd As bdGestionSeltefen.gestionseltefenEntities
    ''' <summary>
    ''' Set only in the constructor, and used by the Loaded query to filter the accounts.
    ''' </summary>
    Private _idEjercicio As Integer
    ''' <summary>
    ''' Written only when a row is accepted, so after cancelling it keeps its earlier value, 0 by
    ''' default.
    ''' </summary>
    Public idCuenta As Integer

    Private Sub btAceptar_Click(sender As Object, e As RoutedEventArgs)
        ' Without a selected row the window stays open, so Enter or a double-click on an empty
        ' grid does nothing.
        If gc.CurrentItem IsNot Nothing Then
            Dim item As bdGestionSeltefen.cuentas = gc.CurrentItem
            idCuenta = item.idCuenta
            Me.DialogResult = True
            Me.Close()
        End If
    End Sub

    Private Sub btCancelar_Click(sender As Object, e As RoutedEventArgs)
        Me.DialogResult = False
        Me.Close()
    End Sub

    Private Sub dxwCuentas_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        Try
            ' Only final accounts of the year are offered, the only ones an entry line accepts.
            gc.ItemsSource = _bd.cuentas.Where(Function(x) x.idEjercicio = _idEjercicio And x.EsCuentaFinal).OrderBy(Function(x) x.NumeroCuenta).ToList
            ' The grid's search box gets focus, so the user can type part of an account number at
            ' once.
            gc.View.SearchControl.Focus()
        Catch ex As Exception
            ErrorNoControladoAp("dxwCuentas_loaded", ex)
            DXMessageBox.Show(ex.Message(), "Error")
        Finally
            ' The splash screen is closed in both the success and the error case.
            If DXSplashScreen.IsActive Then DXSplashScreen.Close()
        End Try
    End Sub

    Public Sub New(bd As bdGestionSeltefen.gestionseltefenEntities, idEjercicio As Integer)
        ' Llamada necesaria para diseñador.
        InitializeComponent()

        ' Agregue cualquier inicialización después de la llamada a InitializeComponent().
        _bd = bd
        _idEjercicio = idEjercicio
    End Sub

    ''' <summary>
    ''' Enter anywhere and a double-click on the view both call Aceptar with Nothing as sender and
    ''' args; the handler does not use either.
    ''' </summary>
    Private Sub dxw_PreviewKeyDown(sender As Object, e As KeyEventArgs) Handles Me.PreviewKeyDown
        If e.Key = Key.Enter Then
            btAceptar_Click(Nothing, Nothing)
        End If
    End Sub

    Private Sub tv_MouseDoubleClick(sender As Object, e As MouseButtonEventArgs) Handles tv.MouseDoubleClick
        btAceptar_Click(Nothing, Nothing)
    End Sub

End Class
