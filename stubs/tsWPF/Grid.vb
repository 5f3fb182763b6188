' Stand-in for tsWPF (the maker's WPF framework): tsGridControl, tsTableView and tsGridColumn, the framework's
' grid, view and column, built on the DevExpress grid stand-in with the few members of their own that screens use.
Imports System.Collections
Imports System.Windows
Imports System.Windows.Input
Imports DevExpress.Xpf.Grid

Namespace tsWPF
    ' XAML content of the grid: a view becomes View, columns go to Columns.
    <System.Windows.Markup.ContentProperty("Contenido")>
    Public Class tsGridControl
        Inherits GridControl

        Public Class ContenidoGrid
            Inherits ObjectModel.Collection(Of Object)
            Private ReadOnly gc As tsGridControl
            Friend Sub New(gc As tsGridControl)
                Me.gc = gc
            End Sub
            Protected Overrides Sub InsertItem(index As Integer, item As Object)
                MyBase.InsertItem(index, item)
                If TypeOf item Is GridColumn Then gc.Columns.Add(DirectCast(item, GridColumn)) Else gc.View = item
            End Sub
        End Class
        Public ReadOnly Property Contenido As ContenidoGrid

        ' The screens' grids show the fields of their rows that no column names (AutoGenerateColumns AddNew) unless
        ' their XAML says otherwise.
        Public Sub New()
            Contenido = New ContenidoGrid(Me)
            AutoGenerateColumns = DevExpress.Xpf.Grid.AutoGenerateColumnsMode.AddNew
        End Sub

        Public Shared ReadOnly MainViewProperty As DependencyProperty = DependencyProperty.Register("MainView", GetType(Object), GetType(tsGridControl))
        Public Shared Shadows ReadOnly ParentProperty As DependencyProperty = DependencyProperty.Register("Parent", GetType(Object), GetType(tsGridControl))

        Public Event DespuesEliminar(gc As tsGridControl)
        Public Event AntesEliminar(gc As tsGridControl, ByRef Cancelar As Boolean)
        Public Event EnterPulsado()
        Public Event AntesExportar(gc As tsGridControl, ByRef Cancelar As Boolean)

        Public Property PropiedadesTS As New PropiedadesTS
        Public Property PropiedadesTSGC As New PropiedadesTS
        Public Property ColumnasDistribuibles As Boolean
        Public Property DragRecord As Boolean
        Public Property Indexador As String
        Public Property Path As String
        Public Property idGrid As Object
        Public Property MainView As Object
            Get
                Return GetValue(MainViewProperty)
            End Get
            Set(value As Object)
                SetValue(MainViewProperty, value)
            End Set
        End Property
        ' The element the grid belongs to for layout purposes (set from XAML by binding).
        Public Shadows Property Parent As Object
            Get
                Return GetValue(ParentProperty)
            End Get
            Set(value As Object)
                SetValue(ParentProperty, value)
            End Set
        End Property

        ' The rows the user picked: the selected rows, or the focused row when none is selected.
        Public ReadOnly Property ElementosSeleccionados As DevExpress.Xpf.Core.ObservableCollectionCore(Of Object)
            Get
                Dim l As New DevExpress.Xpf.Core.ObservableCollectionCore(Of Object)
                If SelectedItems IsNot Nothing Then
                    For Each x In SelectedItems
                        l.Add(x)
                    Next
                End If
                If l.Count = 0 AndAlso CurrentItem IsNot Nothing Then l.Add(CurrentItem)
                Return l
            End Get
        End Property

        Protected Overrides Sub OnPreviewKeyDown(e As KeyEventArgs)
            MyBase.OnPreviewKeyDown(e)
            If e.Key = Key.Enter Then
                RaiseEvent EnterPulsado()
            ElseIf e.Key = Key.Delete AndAlso (Keyboard.Modifiers And ModifierKeys.Control) = ModifierKeys.Control Then
                EliminaFilaActual()
            End If
        End Sub

        ' Ctrl+Del: the focused row leaves its collection and its screen's context (deleted on the screen's save) after AntesEliminar.
        Public Sub EliminaFilaActual()
            Dim fila = CurrentItem
            If fila Is Nothing Then Return
            Dim Cancelar As Boolean = False
            RaiseEvent AntesEliminar(Me, Cancelar)
            If Cancelar Then Return
            ' A row of its screen's context (a table's, not a view's) is deleted from it, as the screens' DespuesEliminar read
            ' their records without it (a required link, as a department's member's, could not be saved just unlinked).
            Dim d As DependencyObject = Me
            While d IsNot Nothing AndAlso Not TypeOf d Is tsUserControl
                d = tsUserControl.VisualOrLogicalParent(d)
            End While
            Dim ctx = If(d Is Nothing, Nothing, DirectCast(d, tsUserControl).Contexto), entrada As Object = Nothing
            If ctx IsNot Nothing AndAlso ctx.ObjectStateManager.TryGetObjectStateEntry(fila, entrada) AndAlso Not CStr(entrada.EntitySet.Name).StartsWith("v") Then ctx.DeleteObject(fila)
            Dim lista = TryCast(ItemsSource, IList)
            If lista IsNot Nothing AndAlso Not lista.IsReadOnly Then
                lista.Remove(fila)
            ElseIf ItemsSource IsNot Nothing Then
                Dim m = ItemsSource.GetType.GetMethod("Remove")
                If m IsNot Nothing Then m.Invoke(ItemsSource, {fila})
            End If
            RefreshData()
            RaiseEvent DespuesEliminar(Me)
        End Sub

        ' Export of the grid rows to Excel, after AntesExportar.
        Public Function Exporta(Fichero As String) As Boolean
            Dim Cancelar As Boolean = False
            RaiseEvent AntesExportar(Me, Cancelar)
            If Cancelar Then Return False
            Dim filas = If(TryCast(ItemsSource, IEnumerable), New ArrayList)
            IO.File.WriteAllBytes(Fichero, Utilidades.Varias.ListaAExcel(filas.Cast(Of Object).ToList, Nothing))
            Return True
        End Function
    End Class

    Public Class tsTableView
        Inherits TableView

        Public Shared ReadOnly ParentViewProperty As DependencyProperty = DependencyProperty.Register("ParentView", GetType(Object), GetType(tsTableView))
        Public Shared ReadOnly SearchTextProperty As DependencyProperty = DependencyProperty.Register("SearchText", GetType(String), GetType(tsTableView),
            New PropertyMetadata(Nothing, Sub(d, e) CType(d, tsTableView).SearchString = CStr(e.NewValue)))
        Public Shared ReadOnly MostrarPinUnpinProperty As DependencyProperty = DependencyProperty.RegisterAttached("MostrarPinUnpin", GetType(Boolean), GetType(tsTableView))
        Public Shared Function GetMostrarPinUnpin(o As DependencyObject) As Boolean
            Return o.GetValue(MostrarPinUnpinProperty)
        End Function
        Public Shared Sub SetMostrarPinUnpin(o As DependencyObject, v As Boolean)
            o.SetValue(MostrarPinUnpinProperty, v)
        End Sub

        Public Property idTable As Object
        Public Property SearchString As String
        Public Property ParentView As Object
            Get
                Return GetValue(ParentViewProperty)
            End Get
            Set(value As Object)
                SetValue(ParentViewProperty, value)
            End Set
        End Property
        Public Property SearchText As String
            Get
                Return GetValue(SearchTextProperty)
            End Get
            Set(value As String)
                SetValue(SearchTextProperty, value)
            End Set
        End Property
    End Class

    Public Class tsGridColumn
        Inherits GridColumn

        Public Shared ReadOnly ShowInFilterProperty As DependencyProperty = DependencyProperty.RegisterAttached("ShowInFilter", GetType(Boolean), GetType(tsGridColumn), New PropertyMetadata(True))
        Public Shared Function GetShowInFilter(o As DependencyObject) As Boolean
            Return o.GetValue(ShowInFilterProperty)
        End Function
        Public Shared Sub SetShowInFilter(o As DependencyObject, v As Boolean)
            o.SetValue(ShowInFilterProperty, v)
        End Sub

        Public Property ColumnType As String
        Public Property IsReadOnly As Boolean
            Get
                Return [ReadOnly]
            End Get
            Set(value As Boolean)
                [ReadOnly] = value
            End Set
        End Property
    End Class
End Namespace
