' Shows a grid of postal-code records, with their municipality and province, so the user can pick
' one; the chosen municipality code and postal code are handed back through two fields. The
' constructor stores the data context and an optional postal code, and the Loaded handler uses
' them to fill the grid. The accept button, the Enter key and a double click on the grid all lead
' to the same accept routine. That routine copies the current row and closes the window with a
' True result.
Imports System.Data
Imports System.Windows
Imports DevExpress.Xpf.Grid
Imports bdGestionSeltefen
Imports System.Linq
Imports tsWPF
Imports DevExpress.Xpf.Core
Public Class dxwMunicipios
    ''' <summary>
    ''' Filled only when a row is accepted, so the caller should read it only after the dialog
    ''' returns True.
    ''' </summary>
    Friend CodigoMunicipio As String
    Friend CodigoPostal As String
    Dim _CodigoPostal As String
    Friend _bd As gestionseltefenEntities


    Private Sub btAceptar_Click(sender As Object, e As RoutedEventArgs)
        If gc.CurrentItem IsNot Nothing Then
            Dim c As codigospostales = CType(gc.CurrentItem, codigospostales)
            CodigoMunicipio = c.CodigoMunicipio
            CodigoPostal = c.CodigoPostal
            DialogResult = True
            Close()
        End If
    End Sub
    Private Sub btCancelar_Click(sender As Object, e As RoutedEventArgs)
        DialogResult = False
        Close()
    End Sub

    Private Sub dxwMunicipios_Loaded(sender As Object, e As RoutedEventArgs) Handles MyBase.Loaded
        Try
            ' An empty postal code, which is the constructor default, loads every record; any
            ' other value keeps only the rows with exactly that code. Both queries eagerly load
            ' the municipality and its province and sort by municipality name.
            If _CodigoPostal <> "" Then
                gc.ItemsSource = _bd.codigospostales.Include("Municipios.Provincias").Where(Function(x) x.CodigoPostal = _CodigoPostal).OrderBy(Function(x) x.municipios.Nombre).ToList()
            Else
                gc.ItemsSource = _bd.codigospostales.Include("Municipios.Provincias").OrderBy(Function(x) x.municipios.Nombre).ToList()
            End If
            gc.View.SearchControl.Focus()
        Catch ex As Exception
            FuncionesDinamicas.ErrorNoControladoAp("dxwMunicipios_Loaded", ex)
            DXMessageBox.Show(ex.Message, "Error")
        Finally
            ' Closes any splash screen still active, whether or not the load failed.
            If DXSplashScreen.IsActive Then
                DXSplashScreen.Close()
            End If
        End Try
    End Sub

    Public Sub New(bd As gestionseltefenEntities, Optional CodigoPostal As String = "")

        ' Llamada necesaria para el diseñador.
        InitializeComponent()
        _CodigoPostal = CodigoPostal
        ' Agregue cualquier inicialización después de la llamada a InitializeComponent().
        _bd = bd

    End Sub

    Private Sub dxw_PreviewKeyDown(sender As Object, e As Input.KeyEventArgs) Handles Me.PreviewKeyDown
        ' Enter anywhere in the window accepts the current row; if no row is current, nothing
        ' happens.
        If e.Key = Input.Key.Enter Then
            btAceptar_Click(Nothing, Nothing)
        End If
    End Sub

    Private Sub tv_MouseDoubleClick(sender As Object, e As Input.MouseButtonEventArgs) Handles tv.MouseDoubleClick
        btAceptar_Click(Nothing, Nothing)
    End Sub
End Class
