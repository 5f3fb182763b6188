' Searches the extended policy view and returns the id of one chosen policy through a field.
' Loading only focuses the search box, and the grid stays empty until a search is run. The search
' filters by cancellation date and then by the typed text. It closes the dialog itself when the
' result points to a single policy, and otherwise fills the grid for the user to choose. Accepting
' from the grid, by button or double click, copies the current row's id and closes with a True
' result.
Imports System.Data
Imports System.Windows
Imports DevExpress.Xpf.Core
Imports System.Linq
Imports System.Linq.Dynamic
Imports tsWPF
Public Class dxwPolizassg
    ''' <summary>
    ''' Result read by the caller after a True dialog result; set either by the search or by the
    ''' grid.
    ''' </summary>
    Friend idPoliza As Integer
    Friend _bd As bdGestionSeltefen.gestionseltefenEntities


    Private Sub btAceptar_Click(sender As Object, e As RoutedEventArgs)
        If gc.CurrentItem IsNot Nothing Then
            idPoliza = CType(gc.CurrentItem, bdGestionSeltefen.vf_polizasextendidas).idPoliza
            DialogResult = True
            Close()
        End If
    End Sub
    Private Sub btCancelar_Click(sender As Object, e As RoutedEventArgs)
        DialogResult = False
        Close()
    End Sub

    Private Sub dxwPolizasSG_Loaded(sender As Object, e As RoutedEventArgs) Handles MyBase.Loaded
        Try
            teBusqueda.Focus()
        Catch ex As Exception
            bdGestionSeltefen.Utilidades.GeneraRegistroCorreoExcepcion(ex, "dxwPolizasSG_Loaded", False, Nothing)
            If DXSplashScreen.IsActive Then
                DXSplashScreen.Close()
            End If
            DXMessageBox.Show(ex.Message, "Error")
        Finally
        End Try
    End Sub

    Public Sub New(bd As bdGestionSeltefen.gestionseltefenEntities)
        ' Llamada necesaria para el diseñador.
        InitializeComponent()

        ' Agregue cualquier inicialización después de la llamada a InitializeComponent().
        _bd = bd

    End Sub

    Private Sub BtBuscar_Click(sender As Object, e As RoutedEventArgs)
        If Not DXSplashScreen.IsActive Then
            DXSplashScreen.Show(Of SplashScreenJalberen)()
        End If
        DXSplashScreen.SetState("Cargando ...")
        Dim l As IQueryable(Of bdGestionSeltefen.vf_polizasextendidas)
        Dim polizas As List(Of bdGestionSeltefen.vf_polizasextendidas)
        ' When the box is unchecked, or its nullable value is Nothing, only policies with no
        ' cancellation date, or one that is today or later, are kept. The comparison uses today's
        ' date without its time.
        If cbIncluirTodos.IsChecked Then
            l = _bd.vf_polizasextendidas.AsQueryable()
        Else
            Dim hoy As Date = Now.Date
            l = _bd.vf_polizasextendidas.Where(Function(x) Not x.FechaBaja.HasValue OrElse x.FechaBaja.Value >= hoy)
        End If
        ' Builds a dynamic LINQ text filter over the id, policyholder, policy number and plate
        ' fields, with its parts joined by "and", and applies it on top of the date filter.
        If teBusqueda.Text <> "" Then
            Dim ParamsBusqueda(0) As Object
            Dim CamposId() As String = {"idPoliza"}
            Dim CamposBusquedas() As String = {"Tomador", "NumeroPoliza", "Matricula"}
            Dim CamposEnterosBusquedas() As String = Nothing
            Dim CamposFechasBusquedas() As String = Nothing
            Dim FiltroBusqueda As String = Utilidades.Varias.GeneraExpresionBusqueda(teBusqueda.Text, CamposId, CamposBusquedas,
                                                                                   CamposEnterosBusquedas, CamposFechasBusquedas, "and")
            l = l.Where(FiltroBusqueda, ParamsBusqueda)
        End If
        polizas = l.ToList()
        DXSplashScreen.Close()
        ' Zero rows show a message and leave the dialog open. One row returns at once. Several
        ' rows that all share one CiaNumeroPoliza are treated as supplements of one policy: for
        ' example, supplements 0, 1 and 2 return the id of supplement 2.
        Select Case polizas.Count
            Case 0
                DXMessageBox.Show("No se han encontrado pólizas con los datos suministrados", "Atención")
            Case 1
                idPoliza = polizas.First.idPoliza
                DialogResult = True
                Close()
            Case Else
                If polizas.GroupBy(Function(x) x.CiaNumeroPoliza).Count = 1 Then
                    idPoliza = polizas.OrderByDescending(Function(x) x.NumeroSuplemento).First.idPoliza
                    DialogResult = True
                    Close()
                Else
                    gc.ItemsSource = polizas
                End If
        End Select
    End Sub

    ''' <summary>
    ''' Double-clicking a row accepts it in the same way as the accept button.
    ''' </summary>
    Private Sub tv_MouseDoubleClick(sender As Object, e As Input.MouseButtonEventArgs) Handles tvPolizas.MouseDoubleClick
        btAceptar_Click(Nothing, Nothing)
    End Sub
End Class
