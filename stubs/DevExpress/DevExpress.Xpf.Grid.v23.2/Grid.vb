' Stand-in for DevExpress WPF grid (DevExpress.Xpf.Grid.v23.2): only the members GestionSeltefen uses. Rows are the items of ItemsSource; row handle = list index.
Imports System.Collections
Imports System.Collections.ObjectModel
Imports System.Collections.Specialized
Imports System.Windows.Controls
Imports System.Windows.Controls.Primitives
Imports System.Windows.Data
Imports System.Windows.Markup
Imports System.Windows.Media
Imports DevExpress.Xpf.Editors
Imports DevExpress.Xpf.Editors.Settings

<Assembly: XmlnsDefinition("http://schemas.devexpress.com/winfx/2008/xaml/grid", "DevExpress.Xpf.Grid")>
<Assembly: XmlnsDefinition("http://schemas.devexpress.com/winfx/2008/xaml/grid", "DevExpress.Xpf.Grid.LookUp")>

Friend Module DPs
    Function Registra(name As String, t As Type, owner As Type, Optional def As Object = Nothing, Optional twoWay As Boolean = False, Optional changed As PropertyChangedCallback = Nothing) As DependencyProperty
        If def Is Nothing AndAlso t.IsValueType Then def = Activator.CreateInstance(t)
        Return DependencyProperty.Register(name, t, owner, New FrameworkPropertyMetadata(def, If(twoWay, FrameworkPropertyMetadataOptions.BindsTwoWayByDefault, FrameworkPropertyMetadataOptions.None), changed))
    End Function
End Module

Namespace DevExpress.Xpf.Grid

    Public Enum NewItemRowPosition
        None
        Top
        Bottom
    End Enum
    Public Enum GridViewNavigationStyle
        None
        Row
        Cell
    End Enum
    Public Enum MultiSelectMode
        None
        Row
        Cell
        MultipleRow
    End Enum
    Public Enum AutoGenerateColumnsMode
        None
        AddNew
        KeepOld
        RemoveOld
    End Enum
    Public Enum ShowFilterPanelMode
        [Default]
        ShowAlways
        Never
    End Enum
    Public Enum ShowSearchPanelMode
        [Default]
        Always
        Never
    End Enum
    Public Enum FixedStyle
        None
        Left
        Right
    End Enum
    Public Enum ColumnSortOrder
        None
        Ascending
        Descending
    End Enum
    Public Enum ColumnFilterMode
        Value
        DisplayText
    End Enum
    Public Enum FilterPopupMode
        [Default]
        List
        CheckedList
        Custom
        DateSmart
        Excel
    End Enum
    Public Enum UnboundColumnType
        Bound
        [Integer]
        [Decimal]
        [DateTime]
        [String]
        [Boolean]
        [Object]
    End Enum
    Public Enum SummaryItemType
        Sum
        Min
        Max
        Count
        Average
        Custom
        None
    End Enum

    Public Class RowEventArgs
        Inherits RoutedEventArgs
        Public Sub New(rowHandle As Integer, row As Object)
            Me.RowHandle = rowHandle : Me.Row = row
        End Sub
        Public ReadOnly Property RowHandle As Integer
        Public ReadOnly Property Row As Object
    End Class
    Public Delegate Sub RowEventHandler(sender As Object, e As RowEventArgs)

    Public Class CellValueChangedEventArgs
        Inherits RowEventArgs
        Public Sub New(rowHandle As Integer, row As Object, column As GridColumn, value As Object, oldValue As Object)
            MyBase.New(rowHandle, row)
            Me.Column = column : Me.Value = value : Me.OldValue = oldValue
        End Sub
        Public ReadOnly Property Column As GridColumn
        Public ReadOnly Property Value As Object
        Public ReadOnly Property OldValue As Object
    End Class
    Public Delegate Sub CellValueChangedEventHandler(sender As Object, e As CellValueChangedEventArgs)

    Public Class InitNewRowEventArgs
        Inherits RoutedEventArgs
        Public Sub New(rowHandle As Integer)
            Me.RowHandle = rowHandle
        End Sub
        Public ReadOnly Property RowHandle As Integer
    End Class
    Public Delegate Sub InitNewRowEventHandler(sender As Object, e As InitNewRowEventArgs)

    Public Class ShowingEditorEventArgs
        Inherits RoutedEventArgs
        Public Sub New(rowHandle As Integer, column As GridColumn, value As Object)
            Me.RowHandle = rowHandle : Me.Column = column : Me.Value = value
        End Sub
        Public ReadOnly Property RowHandle As Integer
        Public ReadOnly Property Column As GridColumn
        Public ReadOnly Property Value As Object
        Public Property Cancel As Boolean
    End Class
    Public Delegate Sub ShowingEditorEventHandler(sender As Object, e As ShowingEditorEventArgs)

    Public Class GridRowValidationEventArgs
        Inherits ValidationEventArgs
        Public Sub New(value As Object, rowHandle As Integer, row As Object)
            MyBase.New(value)
            Me.RowHandle = rowHandle : Me.Row = row
        End Sub
        Public ReadOnly Property RowHandle As Integer
        Public ReadOnly Property Row As Object
    End Class
    Public Delegate Sub GridRowValidationEventHandler(sender As Object, e As GridRowValidationEventArgs)

    Public Class GridCellValidationEventArgs
        Inherits GridRowValidationEventArgs
        Public Sub New(value As Object, rowHandle As Integer, row As Object, column As GridColumn, cellValue As Object)
            MyBase.New(value, rowHandle, row)
            Me.Column = column : Me.CellValue = cellValue
        End Sub
        Public ReadOnly Property Column As GridColumn
        Public ReadOnly Property CellValue As Object
    End Class
    Public Delegate Sub GridCellValidationEventHandler(sender As Object, e As GridCellValidationEventArgs)

    Public Class CustomColumnDisplayTextEventArgs
        Inherits EventArgs
        Public Sub New(column As GridColumn, value As Object, displayText As String)
            Me.Column = column : Me.Value = value : Me.DisplayText = displayText
        End Sub
        Public ReadOnly Property Column As GridColumn
        Public ReadOnly Property Value As Object
        Public Property DisplayText As String
    End Class
    Public Delegate Sub CustomColumnDisplayTextEventHandler(sender As Object, e As CustomColumnDisplayTextEventArgs)

    Public Class FocusedRowChangedEventArgs
        Inherits RoutedEventArgs
        Public Sub New(oldRow As Object, newRow As Object)
            Me.OldRow = oldRow : Me.NewRow = newRow
        End Sub
        Public ReadOnly Property OldRow As Object
        Public ReadOnly Property NewRow As Object
    End Class
    Public Delegate Sub FocusedRowChangedEventHandler(sender As Object, e As FocusedRowChangedEventArgs)

    Public Class GridColumnData
        Inherits DependencyObject
        Public Property Column As GridColumn
        Public Property Value As Object
        Public Property Row As Object
        ' What a column's CellTemplate binds: Data (the row) and DisplayText (the value as text).
        Public ReadOnly Property Data As Object
            Get
                Return Row
            End Get
        End Property
        Public Property DisplayText As String
    End Class

    Public Class GridCellData
        Inherits GridColumnData
        Public Property RowHandle As Integer
    End Class

    Public Class EditGridCellData
        Inherits GridCellData
        Public Sub New(Optional view As DataViewBase = Nothing)
            Me.View = view
        End Sub
        Public Property View As DataViewBase
    End Class

    Public Class GridSummaryItem
        Inherits DependencyObject
        Public Property FieldName As String
        Public Property SummaryType As SummaryItemType
        Public Property DisplayFormat As String
        Public Property ShowInGroupColumnFooter As String
    End Class

    Public Class ColumnSortInfo
        Inherits DependencyObject
        Public Property FieldName As String
        Public Property SortOrder As ColumnSortOrder
    End Class

    <ContentProperty("Format")>
    Public Class FormatCondition
        Inherits DependencyObject
        Public Property Expression As String
        Public Property FieldName As String
        Public Property ApplyToRow As Boolean
        Public Property PredefinedFormatName As String
        Public Property Format As FormatInfo
    End Class

    Public Class GridColumnBase
        Inherits FrameworkContentElement
        Public Shared ReadOnly EditSettingsProperty As DependencyProperty = Registra("EditSettings", GetType(BaseEditSettings), GetType(GridColumnBase))
        Public Shared ReadOnly VisibleProperty As DependencyProperty = Registra("Visible", GetType(Boolean), GetType(GridColumnBase), True)
        Public Shared ReadOnly ReadOnlyProperty As DependencyProperty = Registra("ReadOnly", GetType(Boolean), GetType(GridColumnBase))
        Public Shared ReadOnly HeaderProperty As DependencyProperty = Registra("Header", GetType(Object), GetType(GridColumnBase))
        Public Shared ReadOnly ActualHorizontalHeaderContentAlignmentProperty As DependencyProperty = Registra("ActualHorizontalHeaderContentAlignment", GetType(HorizontalAlignment), GetType(GridColumnBase))
        Public Event Validate As GridCellValidationEventHandler
        Public Property EditSettings As BaseEditSettings
            Get
                Return GetValue(EditSettingsProperty)
            End Get
            Set(value As BaseEditSettings)
                SetValue(EditSettingsProperty, value)
            End Set
        End Property
        Public Property Visible As Boolean
            Get
                Return GetValue(VisibleProperty)
            End Get
            Set(value As Boolean)
                SetValue(VisibleProperty, value)
            End Set
        End Property
        Public Property [ReadOnly] As Boolean
            Get
                Return GetValue(ReadOnlyProperty)
            End Get
            Set(value As Boolean)
                SetValue(ReadOnlyProperty, value)
            End Set
        End Property
        Public Property Header As Object
            Get
                Return GetValue(HeaderProperty)
            End Get
            Set(value As Object)
                SetValue(HeaderProperty, value)
            End Set
        End Property
        Public ReadOnly Property ActualHorizontalHeaderContentAlignment As HorizontalAlignment
            Get
                Return HorizontalHeaderContentAlignment
            End Get
        End Property
        Public Property FieldName As String
        Public Property VisibleIndex As Integer = -1
        Public Property Width As Double = Double.NaN
        ''' <summary>
        ''' MinWidth, MaxWidth, AllowFocus, AllowMoving, AllowResizing, AllowSorting and
        ''' AllowColumnFiltering are only stored. The drawn table's columns take none of them,
        ''' unlike DevExpress, where they limit or enable what the user can do with the column.
        ''' </summary>
        Public Property MinWidth As Double
        Public Property MaxWidth As Double = Double.PositiveInfinity
        Public Property AllowEditing As Boolean? = Nothing
        Public Property AllowFocus As Boolean = True
        Public Property AllowMoving As Boolean? = Nothing
        Public Property AllowResizing As Boolean? = Nothing
        Public Property AllowSorting As Boolean? = Nothing
        Public Property AllowColumnFiltering As Boolean? = Nothing
        Public Property ColumnFilterMode As ColumnFilterMode
        Public Property FilterPopupMode As FilterPopupMode
        Public Property Fixed As FixedStyle
        ''' <summary>
        ''' GroupIndex, SortIndex and SortOrder are only stored here. The rows are neither grouped
        ''' nor sorted by them, unlike the DevExpress grid.
        ''' </summary>
        Public Property GroupIndex As Integer = -1
        Public Property SortIndex As Integer = -1
        Public Property SortOrder As ColumnSortOrder
        Public Property HeaderToolTip As Object
        Public Property HorizontalHeaderContentAlignment As HorizontalAlignment
        Public Property HorizontalContentAlignment As HorizontalAlignment
        Public Property ShowInColumnChooser As Boolean = True
        Public Property IsSmart As Boolean
        Public Property UnboundType As UnboundColumnType
        Public Property CellTemplate As DataTemplate
        Public Property ColumnHeaderTemplate As DataTemplate
        Public Property SummaryItem As GridSummaryItem
        Friend Function OnValidate(e As GridCellValidationEventArgs) As Boolean
            RaiseEvent Validate(Me, e)
            Return e.IsValid
        End Function
    End Class

    Public Class GridColumn
        Inherits GridColumnBase
    End Class

    Public Class GridColumnCollection
        Inherits ObservableCollection(Of GridColumn)
        Default Public Overloads ReadOnly Property Item(fieldName As String) As GridColumn
            Get
                Return Me.FirstOrDefault(Function(c) c.FieldName = fieldName)
            End Get
        End Property
    End Class

    Public Class DataControlDetailDescriptor
        Inherits DependencyObject
        Public Property DataControl As DataControlBase
    End Class

    Public Class DataControlBase
        Inherits Control
        Public Const NewItemRowHandle As Integer = -2147483647
        Public Const InvalidRowHandle As Integer = -2147483648
        Public Const AutoFilterRowHandle As Integer = -2147483646
        Public Shared ReadOnly ItemsSourceProperty As DependencyProperty = Registra("ItemsSource", GetType(Object), GetType(DataControlBase))
        Public Shared ReadOnly CurrentItemProperty As DependencyProperty = Registra("CurrentItem", GetType(Object), GetType(DataControlBase), twoWay:=True)
        Public Shared ReadOnly SelectedItemProperty As DependencyProperty = Registra("SelectedItem", GetType(Object), GetType(DataControlBase), twoWay:=True)
        Public Shared ReadOnly CurrentColumnProperty As DependencyProperty = Registra("CurrentColumn", GetType(GridColumn), GetType(DataControlBase), twoWay:=True)
        ''' <summary>
        ''' FilterString is only stored in this stub and filters no row, whereas in DevExpress it
        ''' sets the grid's filter.
        ''' </summary>
        Public Shared ReadOnly FilterStringProperty As DependencyProperty = Registra("FilterString", GetType(String), GetType(DataControlBase), twoWay:=True)
        Public Property ItemsSource As Object
            Get
                Return GetValue(ItemsSourceProperty)
            End Get
            Set(value As Object)
                SetValue(ItemsSourceProperty, value)
            End Set
        End Property
        Public Property CurrentItem As Object
            Get
                Return GetValue(CurrentItemProperty)
            End Get
            Set(value As Object)
                SetValue(CurrentItemProperty, value)
            End Set
        End Property
        Public Property SelectedItem As Object
            Get
                Return GetValue(SelectedItemProperty)
            End Get
            Set(value As Object)
                SetValue(SelectedItemProperty, value)
            End Set
        End Property
        Public Property CurrentColumn As GridColumn
            Get
                Return GetValue(CurrentColumnProperty)
            End Get
            Set(value As GridColumn)
                SetValue(CurrentColumnProperty, value)
            End Set
        End Property
        Public Property FilterString As String
            Get
                Return GetValue(FilterStringProperty)
            End Get
            Set(value As String)
                SetValue(FilterStringProperty, value)
            End Set
        End Property
        Public Property SelectedItems As IList = New ObservableCollection(Of Object)
        Public Property SelectionMode As MultiSelectMode
        Public Property ShowBorder As Boolean = True
        Public Property ShowLoadingPanel As Boolean
        Public Property AutoGenerateColumns As AutoGenerateColumnsMode
        Public Property AutoPopulateColumns As Boolean
        Public Property EnableSmartColumnsGeneration As Boolean
        Public Property AllowLiveDataShaping As Boolean?
        Public Property AutoExpandAllGroups As Boolean
        Public Property FilterBuilderPopupWidth As Double
        Public Property ShowRowDetailsOnShift As Boolean
        Protected Friend Function Rows() As IList
            Dim s = ItemsSource
            If TypeOf s Is ComponentModel.IListSource Then s = CType(s, ComponentModel.IListSource).GetList()
            If TypeOf s Is IList Then Return s
            If TypeOf s Is IEnumerable Then Return CType(s, IEnumerable).Cast(Of Object)().ToList()
            Return New List(Of Object)
        End Function
        ' The row AddNewRow put into the bound collection, reached through NewItemRowHandle.
        Friend FilaNueva As Object
        Public Function GetRow(rowHandle As Integer) As Object
            If rowHandle = NewItemRowHandle Then Return FilaNueva
            Dim l = Rows()
            Return If(rowHandle >= 0 AndAlso rowHandle < l.Count, l(rowHandle), Nothing)
        End Function
        ''' <summary>
        ''' A row handle here is simply the list index, whatever the sorting or grouping. In the
        ''' DevExpress grid, handles follow the shown row order, so sorting and grouping make them
        ''' differ from list indexes.
        ''' </summary>
        Public Function GetRowHandleByListIndex(listIndex As Integer) As Integer
            Return listIndex
        End Function
        Public Overridable Sub RefreshData()
        End Sub
        ''' <summary>
        ''' Does nothing in this stub, whereas the DevExpress grid refreshes the row with that
        ''' handle.
        ''' </summary>
        Public Sub RefreshRow(rowHandle As Integer)
        End Sub
        Public Sub SelectAll()
            SelectedItems.Clear()
            For Each o In Rows()
                SelectedItems.Add(o)
            Next
        End Sub
        Public Sub UnselectAll()
            SelectedItems.Clear()
        End Sub
    End Class

    Public Class GridDataControlBase
        Inherits DataControlBase
    End Class

    Public Class GridControl
        Inherits GridDataControlBase
        Public Shared ReadOnly ViewProperty As DependencyProperty = Registra("View", GetType(GridViewBase), GetType(GridControl), changed:=Sub(d, e) CType(d, GridControl).Attach(e.OldValue, e.NewValue))
        ''' <summary>
        ''' Never raised in this stub, so a cell shows its bound value's own text. DevExpress raises
        ''' it to let handlers set each cell's display text.
        ''' </summary>
        Public Event CustomColumnDisplayText As CustomColumnDisplayTextEventHandler
        Public Sub New()
            AddHandler Columns.CollectionChanged, AddressOf ColumnsChanged
            View = New TableView()
            Template = Plantilla
        End Sub
        ' Drawn as a WPF DataGrid on ItemsSource (PonFuente), its selected row two-way on CurrentItem, read-only when the
        ' view doesn't allow editing; one column per visible column (PonColumnas).
        Private Shared ReadOnly Plantilla As ControlTemplate = HazPlantilla()
        Private Shared Function HazPlantilla() As ControlTemplate
            Dim f As New FrameworkElementFactory(GetType(DataGrid), "PART_Tabla")
            f.SetValue(DataGrid.AutoGenerateColumnsProperty, False)
            f.SetValue(DataGrid.CanUserAddRowsProperty, False)
            f.SetValue(DataGrid.CanUserDeleteRowsProperty, False)
            f.SetBinding(Selector.SelectedItemProperty, New Binding("CurrentItem") With {.RelativeSource = RelativeSource.TemplatedParent, .Mode = BindingMode.TwoWay, .Converter = New SinMarcador})
            f.SetBinding(DataGrid.IsReadOnlyProperty, New Binding("View.AllowEditing") With {.RelativeSource = RelativeSource.TemplatedParent, .Converter = New Niega})
            ' Above the table, the place of the view's search panel.
            Dim raiz As New FrameworkElementFactory(GetType(DockPanel)), busqueda As New FrameworkElementFactory(GetType(Border), "PART_Busqueda")
            busqueda.SetValue(DockPanel.DockProperty, Dock.Top)
            raiz.AppendChild(busqueda) : raiz.AppendChild(f)
            Return New ControlTemplate(GetType(GridControl)) With {.VisualTree = raiz}
        End Function
        Private tabla As DataGrid
        ' The table's new-item row, picked, is no row: CurrentItem is then Nothing.
        Private Class SinMarcador
            Implements IValueConverter
            Public Function Convert(value As Object, targetType As Type, parameter As Object, culture As Globalization.CultureInfo) As Object Implements IValueConverter.Convert
                Return value
            End Function
            Public Function ConvertBack(value As Object, targetType As Type, parameter As Object, culture As Globalization.CultureInfo) As Object Implements IValueConverter.ConvertBack
                Return If(value Is CollectionView.NewItemPlaceholder, Nothing, value)
            End Function
        End Class
        Public Overrides Sub OnApplyTemplate()
            MyBase.OnApplyTemplate()
            If tabla IsNot Nothing Then
                RemoveHandler tabla.SelectionChanged, AddressOf FilaElegida
                RemoveHandler tabla.BeginningEdit, AddressOf EmpiezaEdicion
                RemoveHandler tabla.CellEditEnding, AddressOf AcabaCelda
                RemoveHandler tabla.RowEditEnding, AddressOf AcabaFila
                RemoveHandler tabla.InitializingNewItem, AddressOf FilaIniciada
                RemoveHandler tabla.CurrentCellChanged, AddressOf CeldaActual
                RemoveHandler tabla.PreviewMouseLeftButtonDown, AddressOf PulsaCelda
                RemoveHandler tabla.MouseDoubleClick, AddressOf DobleClicFila
                RemoveHandler tabla.IsKeyboardFocusWithinChanged, AddressOf SaleFoco
            End If
            tabla = TryCast(GetTemplateChild("PART_Tabla"), DataGrid)
            If tabla Is Nothing Then Return
            ' Row, MultipleRow and Cell all become extended row selection here, so no single cells
            ' are selected. DevExpress's Cell mode selects cells.
            tabla.SelectionMode = If(SelectionMode = MultiSelectMode.None, DataGridSelectionMode.Single, DataGridSelectionMode.Extended)
            AddHandler tabla.SelectionChanged, AddressOf FilaElegida
            AddHandler tabla.BeginningEdit, AddressOf EmpiezaEdicion
            AddHandler tabla.CellEditEnding, AddressOf AcabaCelda
            AddHandler tabla.RowEditEnding, AddressOf AcabaFila
            AddHandler tabla.InitializingNewItem, AddressOf FilaIniciada
            AddHandler tabla.CurrentCellChanged, AddressOf CeldaActual
            AddHandler tabla.PreviewMouseLeftButtonDown, AddressOf PulsaCelda
            AddHandler tabla.MouseDoubleClick, AddressOf DobleClicFila
            AddHandler tabla.IsKeyboardFocusWithinChanged, AddressOf SaleFoco
            PonFuente()
            PonColumnas()
            Dim caja = TryCast(View?.SearchControl, TextBox), sitio = TryCast(GetTemplateChild("PART_Busqueda"), Border)
            If caja IsNot Nothing AndAlso sitio IsNot Nothing AndAlso View.ShowSearchPanelMode = ShowSearchPanelMode.Always Then
                sitio.Child = caja
                RemoveHandler caja.TextChanged, AddressOf Busca
                AddHandler caja.TextChanged, AddressOf Busca
            End If
            ' Rows selected before the table is drawn (SelectAll) show selected.
            If tabla.SelectionMode = DataGridSelectionMode.Extended Then
                For Each o In SelectedItems.Cast(Of Object)().Where(Function(x) tabla.Items.Contains(x)).ToList()
                    tabla.SelectedItems.Add(o)
                Next
            End If
        End Sub
        ' What the table shows: the bound rows. Where the view has a new-item row and the rows are a collection the table
        ' can't add to (an entity's child collection, no IList), a list kept in step with it (Espejo), so that a row
        ' the user adds lands in the bound collection.
        Friend Sub PonFuente()
            If tabla Is Nothing Then Return
            Dim s = ItemsSource
            Dim pos = If(TryCast(View, TableView)?.NewItemRowPosition, NewItemRowPosition.None)
            Dim t = If(s Is Nothing OrElse TypeOf s Is IList OrElse TypeOf s Is ComponentModel.IListSource, Nothing, s.GetType().GetInterfaces().FirstOrDefault(Function(i) i.IsGenericType AndAlso i.GetGenericTypeDefinition() Is GetType(ICollection(Of ))))
            If pos <> NewItemRowPosition.None AndAlso t IsNot Nothing Then s = Activator.CreateInstance(GetType(Espejo(Of )).MakeGenericType(t.GetGenericArguments()(0)), New Object() {s})
            ' The WPF DataGrid draws its new-item row only below the rows. So Top and Bottom give
            ' the same table here, while DevExpress shows a Top new-item row above the rows.
            tabla.CanUserAddRows = pos <> NewItemRowPosition.None
            If tabla.ItemsSource IsNot s Then tabla.ItemsSource = s
        End Sub
        ' The column's CellTemplate as a template column, a check box column for CheckEditSettings (or a Boolean field
        ' without settings), a combo box column on the settings' list for a lookup's settings, else a text column, each
        ' on the column's FieldName.
        Private Sub PonColumnas()
            If tabla Is Nothing OrElse poniendo Then Return
            ' With AutoGenerateColumns, the rows' simple fields that no column names become columns of the grid, each a
            ' GridColumn with the field's FieldName (check box settings for a Boolean), made again with each ItemsSource.
            Dim campos = CamposFila(ItemsSource)
            poniendo = True
            Try
                For Each c In generadas
                    Columns.Remove(c)
                Next
                generadas.Clear()
                ' Every mode but None acts alike here: columns already named stay, and unnamed
                ' simple fields are added. In DevExpress, RemoveOld drops the existing columns
                ' before generating new ones.
                If AutoGenerateColumns <> AutoGenerateColumnsMode.None Then
                    Dim nombradas = Columns.Select(Function(x) x.FieldName).ToList()
                    For Each p As ComponentModel.PropertyDescriptor In campos
                        Dim t = If(Nullable.GetUnderlyingType(p.PropertyType), p.PropertyType)
                        If nombradas.Contains(p.Name) OrElse Not (t.IsPrimitive OrElse t.IsEnum OrElse t Is GetType(String) OrElse t Is GetType(Decimal) OrElse t Is GetType(Date)) Then Continue For
                        Dim c As New GridColumn With {.FieldName = p.Name, .ReadOnly = p.IsReadOnly, .EditSettings = If(t Is GetType(Boolean), New CheckEditSettings, Nothing)}
                        generadas.Add(c)
                        Columns.Add(c)
                    Next
                End If
            Finally
                poniendo = False
            End Try
            tabla.Columns.Clear()
            botonesColumnas.Clear()
            columnasTabla.Clear()
            For Each c In Mostradas(Columns)
                Dim enlace = If(String.IsNullOrEmpty(c.FieldName), Nothing, New Binding(c.FieldName) With {.ConverterCulture = Globalization.CultureInfo.CurrentCulture})
                Dim lookup = TryCast(c.EditSettings, LookUpEditSettingsBase)
                Dim col As DataGridColumn
                ' A Boolean field with no settings is a check box, as the grid picks its editor by the field's type.
                Dim tipo = campos(If(c.FieldName, ""))?.PropertyType
                If c.CellTemplate IsNot Nothing Then
                    col = ColumnaPlantilla(c)
                ElseIf TypeOf c.EditSettings Is CheckEditSettings OrElse (c.EditSettings Is Nothing AndAlso (tipo Is GetType(Boolean) OrElse tipo Is GetType(Boolean?))) Then
                    col = New DataGridCheckBoxColumn With {.Binding = enlace}
                ElseIf lookup IsNot Nothing Then
                    Dim cc As New DataGridComboBoxColumn With {.DisplayMemberPath = lookup.DisplayMember, .SelectedValuePath = lookup.ValueMember}
                    If String.IsNullOrEmpty(lookup.ValueMember) Then cc.SelectedItemBinding = enlace Else cc.SelectedValueBinding = enlace
                    BindingOperations.SetBinding(cc, DataGridComboBoxColumn.ItemsSourceProperty, New Binding("ItemsSource") With {.Source = lookup})
                    col = cc
                ElseIf TypeOf c.EditSettings Is ButtonEditSettings AndAlso CType(c.EditSettings, ButtonEditSettings).Buttons.Count > 0 Then
                    col = ColumnaBotones(c.FieldName, CType(c.EditSettings, ButtonEditSettings))
                Else
                    col = New DataGridTextColumn With {.Binding = enlace}
                End If
                col.Header = If(c.Header, c.FieldName)
                col.SortMemberPath = c.FieldName
                col.IsReadOnly = c.ReadOnly OrElse Not c.AllowEditing.GetValueOrDefault(True)
                col.Width = If(Double.IsNaN(c.Width) OrElse c.Width <= 0, DataGridLength.Auto, New DataGridLength(c.Width))
                tabla.Columns.Add(col)
                columnasTabla(col) = c
            Next
        End Sub
        Private poniendo As Boolean
        Private ReadOnly generadas As New List(Of GridColumn)
        ' The grid's column each drawn column stands for.
        Private ReadOnly columnasTabla As New Dictionary(Of DataGridColumn, GridColumn)
        ' A column with a CellTemplate: the template drawn in a GridCellContentPresenter whose content is the cell's data
        ' (Data, Value, DisplayText, Column) and whose EditValue is the row's field.
        Private Function ColumnaPlantilla(c As GridColumn) As DataGridColumn
            Dim p As New FrameworkElementFactory(GetType(GridCellContentPresenter))
            p.SetValue(ContentControl.ContentTemplateProperty, c.CellTemplate)
            p.SetBinding(ContentControl.ContentProperty, New Binding With {.Converter = New DatosCelda(Me, c), .ConverterCulture = Globalization.CultureInfo.CurrentCulture})
            If Not String.IsNullOrEmpty(c.FieldName) Then p.SetBinding(GridCellContentPresenter.EditValueProperty, New Binding(c.FieldName) With {.Mode = BindingMode.OneWay})
            Return New DataGridTemplateColumn With {.CellTemplate = New DataTemplate With {.VisualTree = p}}
        End Function
        Private Class DatosCelda
            Implements IValueConverter
            Private ReadOnly g As GridControl, c As GridColumn
            Public Sub New(g As GridControl, c As GridColumn)
                Me.g = g : Me.c = c
            End Sub
            Public Function Convert(value As Object, targetType As Type, parameter As Object, culture As Globalization.CultureInfo) As Object Implements IValueConverter.Convert
                Dim v = If(value Is Nothing OrElse String.IsNullOrEmpty(c.FieldName), Nothing, LeeCampo(value, c.FieldName))
                Return New EditGridCellData(g.View) With {.Row = value, .Column = c, .Value = v, .DisplayText = System.Convert.ToString(v, culture)}
            End Function
            Public Function ConvertBack(value As Object, targetType As Type, parameter As Object, culture As Globalization.CultureInfo) As Object Implements IValueConverter.ConvertBack
                Return Binding.DoNothing
            End Function
        End Class
        ' A column whose settings have buttons: the field's text with the buttons on its right, each as a text editor draws
        ' it; a click makes its row the focused one, then raises the button's Click and runs its Command (the default
        ' button: the settings' DefaultButtonClick).
        Private Function ColumnaBotones(campo As String, ajustes As ButtonEditSettings) As DataGridColumn
            Dim panel As New FrameworkElementFactory(GetType(DockPanel))
            Dim botones As New FrameworkElementFactory(GetType(StackPanel))
            botones.SetValue(StackPanel.OrientationProperty, Orientation.Horizontal)
            botones.SetValue(DockPanel.DockProperty, Dock.Right)
            ' A button; its Tag is its index in the list, or the settings for the default one.
            Dim agrega = Sub(contenido As Object, etiqueta As Object)
                             Dim b As New FrameworkElementFactory(GetType(Button))
                             b.SetValue(ContentControl.ContentProperty, contenido)
                             b.SetValue(FrameworkElement.MinWidthProperty, 20.0)
                             b.SetValue(FrameworkElement.TagProperty, etiqueta)
                             b.AddHandler(ButtonBase.ClickEvent, New RoutedEventHandler(AddressOf BotonCelda))
                             botones.AppendChild(b)
                         End Sub
            Dim lista = ajustes.Buttons.OfType(Of ButtonInfo)().ToList()
            For i = 0 To lista.Count - 1
                ' A button marked IsDefaultButton is the default one: it raises the settings' DefaultButtonClick.
                agrega(If(TryCast(lista(i).Content, String), TextEdit.Signo(lista(i).GlyphKind)), If(lista(i).IsDefaultButton, CObj(ajustes), CObj(i)))
            Next
            ' With AllowDefaultButton and none of them the default one, a last button (...) raises DefaultButtonClick.
            If ajustes.AllowDefaultButton AndAlso Not lista.Any(Function(x) x.IsDefaultButton) Then agrega("...", ajustes)
            panel.AppendChild(botones)
            If Not String.IsNullOrEmpty(campo) Then
                Dim texto As New FrameworkElementFactory(GetType(TextBlock))
                texto.SetBinding(TextBlock.TextProperty, New Binding(campo) With {.Mode = BindingMode.OneWay})
                panel.AppendChild(texto)
            End If
            Dim col As New DataGridTemplateColumn With {.CellTemplate = New DataTemplate With {.VisualTree = panel}}
            botonesColumnas(col) = lista
            Return col
        End Function
        Private ReadOnly botonesColumnas As New Dictionary(Of DataGridColumn, List(Of ButtonInfo))
        Private Sub BotonCelda(sender As Object, e As RoutedEventArgs)
            Dim b = CType(sender, Button)
            Dim celda As DependencyObject = b
            Do While celda IsNot Nothing AndAlso Not TypeOf celda Is DataGridCell
                celda = VisualTreeHelper.GetParent(celda)
            Loop
            Dim lista As List(Of ButtonInfo) = Nothing
            If celda Is Nothing OrElse Not botonesColumnas.TryGetValue(CType(celda, DataGridCell).Column, lista) Then Return
            If tabla IsNot Nothing Then tabla.SelectedItem = b.DataContext
            If TypeOf b.Tag Is ButtonEditSettings Then CType(b.Tag, ButtonEditSettings).PulsaPorDefecto() : Return
            Dim bi = lista(CInt(b.Tag))
            bi.Pulsa()
            If bi.Command IsNot Nothing AndAlso bi.Command.CanExecute(Nothing) Then bi.Command.Execute(Nothing)
        End Sub
        ' The fields of the rows: of the first row (a DataRowView gives its table's columns), else of the list's item type.
        Private Shared Function CamposFila(fuente As Object) As ComponentModel.PropertyDescriptorCollection
            Dim primero = TryCast(fuente, IEnumerable)?.Cast(Of Object)().FirstOrDefault()
            If primero IsNot Nothing Then Return ComponentModel.TypeDescriptor.GetProperties(primero)
            Dim lista = fuente?.GetType().GetInterfaces().FirstOrDefault(Function(i) i.IsGenericType AndAlso i.GetGenericTypeDefinition() Is GetType(IEnumerable(Of )))
            If lista Is Nothing Then Return ComponentModel.PropertyDescriptorCollection.Empty
            Return ComponentModel.TypeDescriptor.GetProperties(lista.GetGenericArguments(0))
        End Function
        ' The focus leaving the table for another control of its window (a dialog's Aceptar) posts the edit, as the grid
        ' posts its active editor on losing the focus.
        Private Sub SaleFoco(sender As Object, e As DependencyPropertyChangedEventArgs)
            Dim nuevo = TryCast(Input.Keyboard.FocusedElement, DependencyObject)
            If Not CBool(e.NewValue) AndAlso nuevo IsNot Nothing AndAlso Window.GetWindow(nuevo) Is Window.GetWindow(tabla) Then Confirma()
        End Sub
        ' The search panel: the rows whose shown columns' text holds every word typed; the first becomes the current row,
        ' which Enter in the pickers accepts.
        Private Sub Busca(sender As Object, e As TextChangedEventArgs)
            Dim v = CType(tabla.Items, ComponentModel.IEditableCollectionView)
            If Not tabla.Items.CanFilter OrElse v.IsAddingNew OrElse v.IsEditingItem Then Return
            Dim palabras = CType(sender, TextBox).Text.Split({" "c}, StringSplitOptions.RemoveEmptyEntries)
            Dim cols = Mostradas(Columns).Where(Function(c) Not String.IsNullOrEmpty(c.FieldName)).ToList()
            tabla.Items.Filter = If(palabras.Length = 0, Nothing, New Predicate(Of Object)(Function(o) palabras.All(Function(p) cols.Any(Function(c) CStr(If(GetPath(o, c.FieldName), "").ToString()).IndexOf(p, StringComparison.CurrentCultureIgnoreCase) >= 0))))
            If tabla.SelectedItem Is Nothing AndAlso tabla.Items.Count > 0 Then tabla.SelectedIndex = 0
        End Sub
        ' A double click on a row is the view's MouseDoubleClick (the pickers accept the focused row on it).
        Private Sub DobleClicFila(sender As Object, e As Input.MouseButtonEventArgs)
            If View IsNot Nothing AndAlso ItemsControl.ContainerFromElement(tabla, TryCast(e.OriginalSource, DependencyObject)) IsNot Nothing Then View.RaiseEvent(New Input.MouseButtonEventArgs(e.MouseDevice, e.Timestamp, e.ChangedButton) With {.RoutedEvent = Control.MouseDoubleClickEvent})
        End Sub
        ' The row picked in the table becomes the view's focused row (FocusedRowChanged) and the selected rows (without
        ' multiple selection, the focused row alone, which the lists' double-click handlers read as SelectedItems(0)).
        Private Sub FilaElegida(sender As Object, e As SelectionChangedEventArgs)
            If e.OriginalSource IsNot tabla Then Return
            Dim fila = tabla.SelectedItem
            If View IsNot Nothing AndAlso Not Equals(GetRow(View.FocusedRowHandle), fila) Then View.Enfoca(ManejadorFila(fila))
            If SelectedItems IsNot Nothing Then
                SelectedItems.Clear()
                For Each o In tabla.SelectedItems
                    If o IsNot CollectionView.NewItemPlaceholder Then SelectedItems.Add(o)
                Next
            End If
        End Sub
        ' A cell edits only a field the row can take (a read-only one would make the cell's binding throw), and only when
        ' the view's ShowingEditor lets it; the value it had is kept for CellValueChanged.
        Private Sub EmpiezaEdicion(sender As Object, e As DataGridBeginningEditEventArgs)
            Dim ruta = e.Column.SortMemberPath
            If String.IsNullOrEmpty(ruta) Then e.Cancel = True : Return
            Dim o = e.Row.Item
            If o Is CollectionView.NewItemPlaceholder Then Return
            Dim partes = ruta.Split("."c)
            For i = 0 To partes.Length - 2
                o = ComponentModel.TypeDescriptor.GetProperties(o)(partes(i))?.GetValue(o)
                If o Is Nothing Then e.Cancel = True : Return
            Next
            Dim p = ComponentModel.TypeDescriptor.GetProperties(o)(partes.Last())
            If p Is Nothing OrElse p.IsReadOnly Then e.Cancel = True : Return
            Dim c As GridColumn = Nothing
            columnasTabla.TryGetValue(e.Column, c)
            If c IsNot Nothing Then SetCurrentValue(CurrentColumnProperty, c)
            valorAntes = p.GetValue(o) : campoAntes = p : dueñoAntes = o
            If View IsNot Nothing AndAlso Not View.OnShowingEditor(New ShowingEditorEventArgs(ManejadorFila(e.Row.Item), c, valorAntes)) Then e.Cancel = True
        End Sub
        Private valorAntes As Object, campoAntes As ComponentModel.PropertyDescriptor, dueñoAntes As Object
        Private enEventos As Boolean
        ' A field of a row by its path, as the table's bindings read it (a DataRowView's columns too).
        Private Shared Function LeeCampo(o As Object, ruta As String) As Object
            For Each p In ruta.Split("."c)
                If o Is Nothing Then Return Nothing
                o = ComponentModel.TypeDescriptor.GetProperties(o)(p)?.GetValue(o)
            Next
            Return o
        End Function
        ' A committed cell: its value goes to the row now; when it changed, the column's Validate (refused, the row keeps
        ' the value it had and the cell stays in edit), then CellValueChanging and CellValueChanged; the editor then
        ' shows what the handlers left in the row (the table writes the editor's value once more).
        Private Sub AcabaCelda(sender As Object, e As DataGridCellEditEndingEventArgs)
            Dim tv = TryCast(View, GridViewBase)
            Dim c As GridColumn = Nothing
            If e.Cancel OrElse e.EditAction <> DataGridEditAction.Commit OrElse tv Is Nothing OrElse Not columnasTabla.TryGetValue(e.Column, c) OrElse String.IsNullOrEmpty(c.FieldName) Then Return
            Dim enlaces As New List(Of BindingExpression)
            Dim lv = e.EditingElement.GetLocalValueEnumerator()
            While lv.MoveNext()
                Dim b = BindingOperations.GetBindingExpression(e.EditingElement, lv.Current.Property)
                If b IsNot Nothing AndAlso b.ParentBinding.Path?.Path = c.FieldName Then enlaces.Add(b)
            End While
            For Each b In enlaces
                b.UpdateSource()
                If b.HasError Then Return
            Next
            Dim fila = e.Row.Item
            Dim valor = LeeCampo(fila, c.FieldName)
            If Equals(valor, valorAntes) Then Return
            Dim h = ManejadorFila(fila)
            enEventos = True
            Try
                If Not c.OnValidate(New GridCellValidationEventArgs(valor, h, fila, c, valorAntes)) Then
                    campoAntes?.SetValue(dueñoAntes, valorAntes)
                    e.Cancel = True
                    Return
                End If
                tv.CambiaCelda(New CellValueChangedEventArgs(h, fila, c, valor, valorAntes))
            Finally
                enEventos = False
            End Try
            For Each b In enlaces
                b.UpdateTarget()
            Next
        End Sub
        ' A committed row: ValidateRow (an invalid row stays in edit), then RowUpdated once the table has taken it.
        Private Sub AcabaFila(sender As Object, e As DataGridRowEditEndingEventArgs)
            Dim tv = TryCast(View, GridViewBase)
            If e.Cancel OrElse e.EditAction <> DataGridEditAction.Commit OrElse tv Is Nothing Then Return
            Dim fila = e.Row.Item, h = ManejadorFila(fila)
            enEventos = True
            Try
                If Not tv.ValidaFila(New GridRowValidationEventArgs(fila, h, fila)) Then e.Cancel = True : Return
            Finally
                enEventos = False
            End Try
            Dispatcher.BeginInvoke(New Action(Sub() tv.FilaActualizada(New RowEventArgs(h, fila))))
        End Sub
        ' A row the user starts in the new-item row is already in the bound collection: it is the new row (InitNewRow)
        ' and the current one, which the handlers of its cells and row read.
        Private Sub FilaIniciada(sender As Object, e As InitializingNewItemEventArgs)
            TryCast(View, GridViewBase)?.Nueva(e.NewItem, True)
        End Sub
        ' The table's current cell gives the grid's CurrentColumn.
        Private Sub CeldaActual(sender As Object, e As EventArgs)
            Dim c As GridColumn = Nothing
            If tabla.CurrentColumn IsNot Nothing AndAlso columnasTabla.TryGetValue(tabla.CurrentColumn, c) Then SetCurrentValue(CurrentColumnProperty, c)
        End Sub
        ' A press on a button inside a cell (a CellTemplate's) first makes that cell the current one, its row the current
        ' row, as a press on the cell itself does, so the button's Click finds them.
        Private Sub PulsaCelda(sender As Object, e As Input.MouseButtonEventArgs)
            Dim d = TryCast(e.OriginalSource, DependencyObject)
            Dim boton = False
            Do While d IsNot Nothing AndAlso Not TypeOf d Is DataGridCell
                If TypeOf d Is ButtonBase Then boton = True
                d = If(TypeOf d Is Visual OrElse TypeOf d Is Media3D.Visual3D, VisualTreeHelper.GetParent(d), LogicalTreeHelper.GetParent(d))
            Loop
            Dim celda = TryCast(d, DataGridCell)
            If Not boton OrElse celda Is Nothing OrElse celda.DataContext Is CollectionView.NewItemPlaceholder Then Return
            tabla.SetCurrentValue(Selector.SelectedItemProperty, celda.DataContext)
            tabla.CurrentCell = New DataGridCellInfo(celda.DataContext, celda.Column)
        End Sub
        ' The row handle of a row of the table: NewItemRowHandle for the row being added (or added and not among the
        ' rows a query gives again), else its place in the rows.
        Friend Function ManejadorFila(fila As Object) As Integer
            Dim i = If(fila Is Nothing, -1, Rows().IndexOf(fila))
            Dim v = TryCast(tabla?.Items, ComponentModel.IEditableCollectionView)
            If fila IsNot Nothing AndAlso fila Is FilaNueva AndAlso (i < 0 OrElse (v IsNot Nothing AndAlso v.CurrentAddItem Is fila)) Then Return NewItemRowHandle
            Return If(i < 0, InvalidRowHandle, i)
        End Function
        ' Ends the table's edit (the row's, with its events); asked from inside those events, once they are over.
        Friend Function Confirma() As Boolean
            If tabla Is Nothing Then Return True
            If enEventos Then
                Dispatcher.BeginInvoke(New Action(Sub() tabla.CommitEdit(DataGridEditingUnit.Row, True)))
                Return True
            End If
            Return tabla.CommitEdit(DataGridEditingUnit.Row, True)
        End Function
        ' A row added to, or taken from, a collection that tells no one (an entity's child collection) shows once the
        ' table refreshes: when it becomes the current row, and on RefreshData.
        Private Sub Refresca()
            Dim v = If(tabla Is Nothing, Nothing, CType(tabla.Items, ComponentModel.IEditableCollectionView))
            If v Is Nothing OrElse v.IsAddingNew OrElse v.IsEditingItem Then Return
            If TypeOf tabla.ItemsSource Is IEspejo Then CType(tabla.ItemsSource, IEspejo).Copia() Else tabla.Items.Refresh()
        End Sub
        Protected Overrides Sub OnPropertyChanged(e As DependencyPropertyChangedEventArgs)
            MyBase.OnPropertyChanged(e)
            If e.Property Is CurrentItemProperty AndAlso tabla IsNot Nothing AndAlso e.NewValue IsNot Nothing AndAlso Not tabla.Items.Contains(e.NewValue) Then
                Refresca()
                If tabla.Items.Contains(e.NewValue) Then tabla.SetCurrentValue(Selector.SelectedItemProperty, e.NewValue)
            End If
            If e.Property Is ItemsSourceProperty Then PonFuente()
            If e.Property Is ItemsSourceProperty AndAlso AutoGenerateColumns <> AutoGenerateColumnsMode.None Then PonColumnas()
        End Sub
        Public Overrides Sub RefreshData()
            MyBase.RefreshData()
            Refresca()
        End Sub
        Private Sub Attach(oldView As GridViewBase, newView As GridViewBase)
            If oldView IsNot Nothing Then RemoveLogicalChild(oldView) : oldView.DataControl = Nothing
            If newView IsNot Nothing Then
                AddLogicalChild(newView)
                newView.DataControl = Me
                For Each c In newView.PendingColumns.ToList()
                    Columns.Add(c)
                Next
                newView.PendingColumns.Clear()
            End If
            PonFuente()
        End Sub
        Private Sub ColumnsChanged(sender As Object, e As NotifyCollectionChangedEventArgs)
            If e.OldItems IsNot Nothing Then
                For Each c As GridColumn In e.OldItems
                    RemoveLogicalChild(c)
                Next
            End If
            If e.NewItems IsNot Nothing Then
                For Each c As GridColumn In e.NewItems
                    AddLogicalChild(c)
                Next
            End If
            PonColumnas()
        End Sub
        Public Property View As GridViewBase
            Get
                Return GetValue(ViewProperty)
            End Get
            Set(value As GridViewBase)
                SetValue(ViewProperty, value)
            End Set
        End Property
        Public ReadOnly Property Columns As New GridColumnCollection
        ''' <summary>
        ''' TotalSummary, GroupSummary and SortInfo are only held here. No summary is computed or
        ''' shown and no sort is applied, unlike DevExpress.
        ''' </summary>
        Public ReadOnly Property TotalSummary As New ObservableCollection(Of GridSummaryItem)
        Public ReadOnly Property GroupSummary As New ObservableCollection(Of GridSummaryItem)
        Public ReadOnly Property SortInfo As New ObservableCollection(Of ColumnSortInfo)
        Public Property AutoCommitRowEdit As Boolean
        Public Function GetFocusedRow() As Object
            Return If(View Is Nothing, CurrentItem, GetRow(View.FocusedRowHandle))
        End Function
        Public Function GetCellValue(rowHandle As Integer, fieldName As String) As Object
            Dim r = GetRow(rowHandle)
            Return If(r Is Nothing, Nothing, GetPath(r, fieldName))
        End Function
        Public Sub SetCellValue(rowHandle As Integer, fieldName As String, value As Object)
            Dim r = GetRow(rowHandle)
            If r Is Nothing OrElse String.IsNullOrEmpty(fieldName) Then Return
            Dim parts = fieldName.Split("."c)
            For i = 0 To parts.Length - 2
                r = r.GetType().GetProperty(parts(i)).GetValue(r)
                If r Is Nothing Then Return
            Next
            Dim p = r.GetType().GetProperty(parts.Last())
            ' A field the row doesn't have is left alone, as the grid does.
            If p Is Nothing Then Return
            Dim t = If(Nullable.GetUnderlyingType(p.PropertyType), p.PropertyType)
            p.SetValue(r, If(value Is Nothing OrElse t.IsInstanceOfType(value), value, Convert.ChangeType(value, t)))
        End Sub
        Public Sub SetCellValue(rowHandle As Integer, column As GridColumn, value As Object)
            SetCellValue(rowHandle, column.FieldName, value)
        End Sub
        ' The columns shown: the visible ones, in VisibleIndex order (the fields AgregaTodosCampos adds are visible).
        Friend Shared Function Mostradas(cols As IEnumerable(Of GridColumn)) As IEnumerable(Of GridColumn)
            Return cols.Where(Function(x) x.Visible).OrderBy(Function(x) If(x.VisibleIndex < 0, Integer.MaxValue, x.VisibleIndex))
        End Function
        Friend Shared Function GetPath(o As Object, path As String) As Object
            For Each p In path.Split("."c)
                If o Is Nothing Then Return Nothing
                o = o.GetType().GetProperty(p)?.GetValue(o)
            Next
            Return o
        End Function
        ''' <summary>
        ''' Both do nothing, as this stub groups no rows, whereas DevExpress expands or collapses
        ''' every group row.
        ''' </summary>
        Public Sub ExpandAllGroups()
        End Sub
        Public Sub CollapseAllGroups()
        End Sub
    End Class

    ' A list kept in step with a collection that is no IList (an entity's child collection), for the drawn table to add
    ' rows to: what is added to it or taken from it is added to or taken from that collection.
    Friend Interface IEspejo
        Sub Copia()
    End Interface
    Friend Class Espejo(Of T)
        Inherits ObservableCollection(Of T)
        Implements IEspejo
        Private ReadOnly fuente As ICollection(Of T)
        Private copiando As Boolean
        Public Sub New(fuente As ICollection(Of T))
            Me.fuente = fuente
            Copia()
        End Sub
        ' Takes in what the collection gained or lost meanwhile.
        Public Sub Copia() Implements IEspejo.Copia
            copiando = True
            Try
                For Each x In Me.Except(fuente).ToList()
                    Remove(x)
                Next
                For Each x In fuente.Except(Me).ToList()
                    Add(x)
                Next
            Finally
                copiando = False
            End Try
        End Sub
        Protected Overrides Sub InsertItem(index As Integer, item As T)
            MyBase.InsertItem(index, item)
            If Not copiando Then fuente.Add(item)
        End Sub
        Protected Overrides Sub RemoveItem(index As Integer)
            Dim item = Me(index)
            MyBase.RemoveItem(index)
            If Not copiando Then fuente.Remove(item)
        End Sub
    End Class

    Public Class DataViewBase
        Inherits Control
        Public Shared ReadOnly FocusedRowHandleProperty As DependencyProperty = Registra("FocusedRowHandle", GetType(Integer), GetType(DataViewBase), DataControlBase.InvalidRowHandle, True)
        Public Shared ReadOnly AllowEditingProperty As DependencyProperty = Registra("AllowEditing", GetType(Boolean), GetType(DataViewBase), True)
        Public Shared ReadOnly SearchStringProperty As DependencyProperty = Registra("SearchString", GetType(String), GetType(DataViewBase), twoWay:=True)
        Public Shared ReadOnly FindFilterTextProperty As DependencyProperty = Registra("FindFilterText", GetType(String), GetType(DataViewBase))
        Public Property FindFilterText As String
            Get
                Return GetValue(FindFilterTextProperty)
            End Get
            Set(value As String)
                SetValue(FindFilterTextProperty, value)
            End Set
        End Property
        Public Event FocusedRowChanged As FocusedRowChangedEventHandler
        Public Event ShowingEditor As ShowingEditorEventHandler
        Friend ReadOnly PendingColumns As New GridColumnCollection
        Public Property DataControl As DataControlBase
        Public Property FocusedRowHandle As Integer
            Get
                Return GetValue(FocusedRowHandleProperty)
            End Get
            Set(value As Integer)
                SetValue(FocusedRowHandleProperty, value)
            End Set
        End Property
        Public Property AllowEditing As Boolean
            Get
                Return GetValue(AllowEditingProperty)
            End Get
            Set(value As Boolean)
                SetValue(AllowEditingProperty, value)
            End Set
        End Property
        ''' <summary>
        ''' SearchString is only stored. The search box's text and its filtering don't follow it,
        ''' whereas in DevExpress it is the search panel's text.
        ''' </summary>
        Public Property SearchString As String
            Get
                Return GetValue(SearchStringProperty)
            End Get
            Set(value As String)
                SetValue(SearchStringProperty, value)
            End Set
        End Property
        Public ReadOnly Property Columns As GridColumnCollection
            Get
                Dim g = TryCast(DataControl, GridControl)
                Return If(g Is Nothing, PendingColumns, g.Columns)
            End Get
        End Property
        ''' <summary>
        ''' Nothing in this stub sets ActiveEditor, so it stays Nothing. In DevExpress it gives the
        ''' editor open in the focused cell.
        ''' </summary>
        Public Property ActiveEditor As BaseEdit
        ''' <summary>
        ''' Never assigned here, so always False. DevExpress makes it True while a row or cell of
        ''' the view fails validation.
        ''' </summary>
        Public ReadOnly Property HasValidationError As Boolean
        ' The search panel's box, drawn above the table with ShowSearchPanelMode Always.
        Public ReadOnly Property SearchControl As Control = New TextBox
        ''' <summary>
        ''' NavigationStyle and the plain properties after it, except ShowSearchPanelMode, are only
        ''' stored and change nothing drawn. In DevExpress each of them changes the view's
        ''' navigation, panels, summaries or menus.
        ''' </summary>
        Public Property NavigationStyle As GridViewNavigationStyle = GridViewNavigationStyle.Cell
        Public Property ShowSearchPanelMode As ShowSearchPanelMode
        Public Property ShowSearchPanelFindButton As Boolean
        Public Property ShowFilterPanelMode As ShowFilterPanelMode
        Public Property ShowTotalSummary As Boolean
        Public Property ShowFixedTotalSummary As Boolean
        Public Property ShowGroupPanel As Boolean = True
        Public Property DetailDescriptor As DataControlDetailDescriptor
        Public Property AllowConditionalFormattingMenu As Boolean
        ' Ends the drawn table's edit, with the grid's cell and row events.
        Public Function CommitEditing(Optional forceCommit As Boolean = False, Optional cleanHasValidationErrors As Boolean = False) As Boolean
            Dim g = TryCast(DataControl, GridControl)
            Return g Is Nothing OrElse g.Confirma()
        End Function
        ''' <summary>
        ''' PostEditor, CloseEditor, ShowEditor, MoveNextCell, CancelRowEdit and ShowSearchPanel
        ''' have empty bodies in this stub. In DevExpress they post or close the active editor, open
        ''' one in the focused cell, move to the next cell, cancel the row's edits and show the
        ''' search panel.
        ''' </summary>
        Public Sub PostEditor()
        End Sub
        Public Sub CloseEditor()
        End Sub
        Public Sub ShowEditor(Optional selectAll As Boolean = False)
        End Sub
        Public Sub MoveNextCell()
        End Sub
        Public Sub CancelRowEdit()
        End Sub
        Public Sub ShowSearchPanel(moveFocusToSearchPanel As Boolean)
        End Sub
        ' The export: the visible columns (caption, or FieldName) over the rows' values; xlsx through ClosedXML, csv as
        ' plain text. There is no legacy xls writer, so ExportToXls writes the xlsx content.
        Private Function Tabla() As List(Of Object())
            Dim g = TryCast(DataControl, GridControl)
            Dim cols = GridControl.Mostradas(Columns).ToList()
            Dim t As New List(Of Object()) From {cols.Select(Function(c) CObj(If(c.Header?.ToString(), c.FieldName))).ToArray()}
            If g IsNot Nothing Then
                For Each fila In g.Rows()
                    t.Add(cols.Select(Function(c) If(String.IsNullOrEmpty(c.FieldName), Nothing, GridControl.GetPath(fila, c.FieldName))).ToArray())
                Next
            End If
            Return t
        End Function
        Public Sub ExportToXlsx(path As String)
            Using wb As New ClosedXML.Excel.XLWorkbook()
                Dim ws = wb.AddWorksheet("Hoja1")
                Dim t = Tabla()
                For f = 0 To t.Count - 1
                    For c = 0 To t(f).Length - 1
                        Dim v = t(f)(c)
                        If v Is Nothing Then Continue For
                        If TypeOf v Is Date Then
                            ws.Cell(f + 1, c + 1).SetValue(CDate(v))
                        ElseIf TypeOf v Is Boolean Then
                            ws.Cell(f + 1, c + 1).SetValue(CBool(v))
                        ElseIf TypeOf v Is IConvertible AndAlso Not TypeOf v Is String AndAlso Not TypeOf v Is Char AndAlso Not TypeOf v Is [Enum] Then
                            ws.Cell(f + 1, c + 1).SetValue(Convert.ToDouble(v))
                        Else
                            ws.Cell(f + 1, c + 1).SetValue(v.ToString())
                        End If
                    Next
                Next
                ' Through a stream: ClosedXML refuses a file name ending other than .xlsx (ExportToXls passes a .xls one).
                Using fs = IO.File.Create(path)
                    wb.SaveAs(fs)
                End Using
            End Using
        End Sub
        Public Sub ExportToXls(path As String)
            ExportToXlsx(path)
        End Sub
        Public Sub ExportToCsv(path As String)
            Dim sep = Globalization.CultureInfo.CurrentCulture.TextInfo.ListSeparator
            Dim lineas = Tabla().Select(Function(f) String.Join(sep, f.Select(Function(v)
                                                                                    Dim s = Convert.ToString(v, Globalization.CultureInfo.CurrentCulture)
                                                                                    Return If(s.Contains(sep) OrElse s.Contains("""") OrElse s.Contains(vbLf), """" & s.Replace("""", """""") & """", s)
                                                                                End Function)))
            IO.File.WriteAllLines(path, lineas, New Text.UTF8Encoding(True))
        End Sub
        Protected Sub OnFocusedRowChanged(oldRow As Object, newRow As Object)
            RaiseEvent FocusedRowChanged(Me, New FocusedRowChangedEventArgs(oldRow, newRow))
        End Sub
        ' The row the user picks in the grid's table becomes the focused row.
        Friend Sub Enfoca(rowHandle As Integer)
            Dim antes = DataControl?.GetRow(FocusedRowHandle)
            SetCurrentValue(FocusedRowHandleProperty, rowHandle)
            OnFocusedRowChanged(antes, DataControl?.GetRow(rowHandle))
        End Sub
        Protected Friend Function OnShowingEditor(e As ShowingEditorEventArgs) As Boolean
            RaiseEvent ShowingEditor(Me, e)
            Return Not e.Cancel
        End Function
    End Class

    Public Class GridViewBase
        Inherits DataViewBase
        Public Event InitNewRow As InitNewRowEventHandler
        Public Event CellValueChanged As CellValueChangedEventHandler
        Public Event CellValueChanging As CellValueChangedEventHandler
        Public Event ValidateRow As GridRowValidationEventHandler
        Public Event RowUpdated As RowEventHandler
        Public Property ShowGroupFooters As Boolean
        Public Property GroupValueTemplate As DataTemplate
        Public Property RowStyle As Style
        Public Sub AddNewRow(Optional focusNewRow As Boolean = True)
            Dim g = TryCast(DataControl, DataControlBase)
            ' The row goes into the bound collection itself: an entity's child collection is an ICollection(Of T).
            Dim l = If(g Is Nothing, Nothing, g.ItemsSource)
            If TypeOf l Is ComponentModel.IListSource Then
                ' A query result: added through the list its view shows (an IBindingList, e.g. EF's ObjectView).
                Dim v = TryCast(CollectionViewSource.GetDefaultView(l), ComponentModel.IEditableCollectionView)
                If v IsNot Nothing AndAlso v.CanAddNew Then
                    Nueva(v.AddNew(), True)
                    v.CommitNew()
                    Return
                End If
                l = CType(l, ComponentModel.IListSource).GetList()
            End If
            If l IsNot Nothing Then
                Dim t = l.GetType().GetInterfaces().FirstOrDefault(Function(i) i.IsGenericType AndAlso i.GetGenericTypeDefinition() Is GetType(ICollection(Of )))
                If t IsNot Nothing AndAlso Not CBool(t.GetProperty("IsReadOnly").GetValue(l)) Then
                    Dim fila = Activator.CreateInstance(t.GetGenericArguments()(0))
                    t.GetMethod("Add").Invoke(l, {fila})
                    Nueva(fila, True)
                End If
            End If
        End Sub
        ' A row just put into the bound collection (by AddNewRow, or by the table's new-item row): reached through
        ' NewItemRowHandle and focused, then InitNewRow.
        Friend Sub Nueva(fila As Object, actual As Boolean)
            DataControl.FilaNueva = fila
            If actual Then DataControl.CurrentItem = fila
            FocusedRowHandle = DataControlBase.NewItemRowHandle
            RaiseEvent InitNewRow(Me, New InitNewRowEventArgs(DataControlBase.NewItemRowHandle))
        End Sub
        Friend Sub CambiaCelda(e As CellValueChangedEventArgs)
            ' CellValueChanging is raised here only after the value is already in the row, just
            ' ahead of CellValueChanged. DevExpress raises it while the editor's value changes,
            ' before the value is posted.
            RaiseEvent CellValueChanging(Me, e)
            RaiseEvent CellValueChanged(Me, e)
        End Sub
        Friend Function ValidaFila(e As GridRowValidationEventArgs) As Boolean
            RaiseEvent ValidateRow(Me, e)
            Return e.IsValid
        End Function
        Friend Sub FilaActualizada(e As RowEventArgs)
            RaiseEvent RowUpdated(Me, e)
        End Sub
    End Class

    Public Class TableView
        Inherits GridViewBase
        ''' <summary>
        ''' Held only: no condition formats any cell in this stub, unlike DevExpress.
        ''' </summary>
        Public ReadOnly Property FormatConditions As New ObservableCollection(Of FormatCondition)
        Public Property AutoWidth As Boolean
        Public Property AllowPerPixelScrolling As Boolean
        Public Property BestFitMaxRowCount As Integer = -1
        ' Where set, the drawn table has a new-item row (GridControl.PonFuente).
        Public Shared ReadOnly NewItemRowPositionProperty As DependencyProperty = Registra("NewItemRowPosition", GetType(NewItemRowPosition), GetType(TableView), changed:=Sub(d, e) TryCast(CType(d, TableView).DataControl, GridControl)?.PonFuente())
        Public Property NewItemRowPosition As NewItemRowPosition
            Get
                Return GetValue(NewItemRowPositionProperty)
            End Get
            Set(value As NewItemRowPosition)
                SetValue(NewItemRowPositionProperty, value)
            End Set
        End Property
        Public Property ShowAutoFilterRow As Boolean
        Public Property FixedLineWidth As Double
        Public Shared ReadOnly FixedLineColorProperty As DependencyProperty = Registra("FixedLineColor", GetType(Brush), GetType(TableView))
        Public Property FixedLineColor As Brush
            Get
                Return GetValue(FixedLineColorProperty)
            End Get
            Set(value As Brush)
                SetValue(FixedLineColorProperty, value)
            End Set
        End Property
        Public Property ColumnWidthMode As Object
        Public Property AutoGenerateColumns As AutoGenerateColumnsMode
        Public Property PanelBorderThickness As Thickness
        Public Property ShowVerticalContentSplitter As Boolean
        Public Property ShowHorizontalContentSplitter As Boolean
        Public Property ShowTotalSummaryInFixedColumns As Boolean
    End Class

    ' The cell a column's CellTemplate is drawn in: its content is the cell's data, EditValue the row's field.
    Public Class GridCellContentPresenter
        Inherits ContentControl
        Public Shared ReadOnly EditValueProperty As DependencyProperty = Registra("EditValue", GetType(Object), GetType(GridCellContentPresenter))
        Public Property EditValue As Object
            Get
                Return GetValue(EditValueProperty)
            End Get
            Set(value As Object)
                SetValue(EditValueProperty, value)
            End Set
        End Property
    End Class
    Public Class GridRowContent
        Inherits ContentControl
    End Class
    Public Class RowControl
        Inherits ContentControl
    End Class

End Namespace

Namespace DevExpress.Xpf.Grid.LookUp
    Public Class LookUpEdit
        Inherits LookUpEditBase
    End Class
End Namespace
