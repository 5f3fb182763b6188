Imports DevExpress.Xpf.Core
Imports System.Windows
Imports tsl5.Extensiones

Public Class dxwConceptosPredefinidos
    Friend _bd As bdGestionSeltefen.gestionseltefenEntities
    ''' <summary>
    ''' Set only on acceptance, either from the selected row or from a search that returns exactly
    ''' one concept.
    ''' </summary>
    Public idConcepto As Integer
    Private Sub btAceptar_Click(sender As Object, e As Windows.RoutedEventArgs)
        If gc.CurrentItem IsNot Nothing Then
            idConcepto = CType(gc.CurrentItem, bdGestionSeltefen.conceptosapuntes).idConcepto
            DialogResult = True
            Me.Close()
        End If
    End Sub
    Private Sub btCancelar_Click(sender As Object, e As Windows.RoutedEventArgs)
        DialogResult = False
        Me.Close()
    End Sub
    Private Sub dxw_Loaded(sender As Object, e As Windows.RoutedEventArgs) Handles Me.Loaded
        Try

            ' The grid starts empty; nothing is loaded until a search runs.
            teBusqueda.Focus()

        Catch ex As Exception
            DXMessageBox.Show(ex.Message, "Error")
        Finally
            If DXSplashScreen.IsActive Then
                DXSplashScreen.Close()
            End If
        End Try
    End Sub
    Public Sub New(bd As bdGestionSeltefen.gestionseltefenEntities)
        InitializeComponent()
        _bd = bd
    End Sub
    Private Sub dxw_PreviewKeyDown(sender As Object, e As Input.KeyEventArgs) Handles Me.PreviewKeyDown
        ' Enter accepts the current grid row rather than running the search. When nothing has been
        ' searched yet, the grid is empty and Enter does nothing.
        If e.Key = Input.Key.Enter Then
            btAceptar_Click(Nothing, Nothing)
        End If

    End Sub
    Private Sub tv_MouseDoubleClick(sender As Object, e As Input.MouseButtonEventArgs) Handles tv.MouseDoubleClick
        btAceptar_Click(Nothing, Nothing)
    End Sub

    Private Sub btBuscar_Click(sender As Object, e As Windows.RoutedEventArgs)
        Try
            ' The splash screen is closed before any message box appears. If an exception happens,
            ' the catch block closes it instead.
            DXSplashScreen.Show(Of tsWPF.SplashScreenJalberen)()
            DXSplashScreen.SetState("Cargando Datos ...")
            Dim texto As String = teBusqueda.Text.Trim
            Dim predicado = ""
            ' With empty or blank text, predicado stays "" and the unfiltered query below is used.
            If texto <> "" Then
                Dim c() As String = {"Codigo", "Concepto"}
                ' Builds a text predicate that matches the search terms against the Codigo and
                ' Concepto columns, joined with "and".
                predicado = tsWPF.Utilidades.Varias.GeneraExpresionBusqueda(texto, Nothing, c, Nothing, Nothing, "and")

            End If
            Dim r As List(Of bdGestionSeltefen.conceptosapuntes)
            If predicado <> "" Then
                ' A one-element parameter array, holding Nothing, passed to the Where overload
                ' that takes a string predicate.
                Dim u(0) As Object
                r = _bd.conceptosapuntes.Where(predicado, u).OrderBy(Function(x) x.Concepto).ToList
            Else
                ' With no search text, every concept whose Concepto is not empty is listed.
                r = _bd.conceptosapuntes.Where(Function(x) x.Concepto <> "").OrderBy(Function(x) x.Concepto).ToList
            End If
            DXSplashScreen.Close()
            ' With 0 matches, a message is shown and the window stays open. With exactly 1, that
            ' concept is chosen and the window closes. With several, for example 5, they fill the
            ' grid and focus moves there so the user can pick one with Enter or a double-click.
            Select Case r.Count
                Case 0
                    DXMessageBox.Show("No se han encontrado conceptos con los datos suministrados", "Atención")
                Case 1
                    idConcepto = r.First.idConcepto
                    DialogResult = True
                    Me.Close()
                Case Else
                    gc.ItemsSource = r
                    gc.Focus()
            End Select


        Catch ex As Exception
            If DXSplashScreen.IsActive Then
                DXSplashScreen.Close()
            End If
            DXMessageBox.Show(ex.Message, "Error")
        End Try
    End Sub
End Class
