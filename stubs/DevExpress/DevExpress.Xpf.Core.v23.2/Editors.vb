' Stand-in for DevExpress WPF editors (DevExpress.Xpf.Editors namespaces of DevExpress.Xpf.Core.v23.2): only the members GestionSeltefen uses.
Imports System.Collections
Imports System.Collections.ObjectModel
Imports System.Windows.Controls
Imports System.Windows.Controls.Primitives
Imports System.Windows.Data
Imports System.Windows.Input
Imports System.Windows.Markup
Imports System.Windows.Media

Namespace DevExpress.Xpf.Editors.Validation
    Public Enum InvalidValueBehavior
        AllowLeaveEditor
        WaitForValidValue
    End Enum
End Namespace

Namespace DevExpress.Xpf.Editors
    Public Enum EditMode
        Standalone
        InplaceActive
        InplaceInactive
    End Enum
    Public Enum MaskType
        None
        DateTime
        DateTimeAdvancingCaret
        Numeric
        RegEx
        Regular
        Simple
        TimeSpan
        TimeSpanAdvancingCaret
        DateOnly
        TimeOnly
    End Enum
    Public Enum ClipboardMode
        [Default]
        Never
        Always
    End Enum
    Public Enum GlyphKind
        None
        User
        DropDown
        Regular
        Right
        Left
        Up
        Down
        Cancel
        Apply
        Plus
        Minus
        Redo
        Undo
        Refresh
        Search
        NextPage
        PrevPage
        Last
        First
        Edit
        Info
        OpenFile
    End Enum
    Public Enum NullValueButtonPlacement
        None
        EditBox
        Popup
    End Enum
    Public Enum ErrorType
        None
        Critical
        Warning
        Information
        [Default]
        User1
        User2
        User3
        User4
        User5
        User6
        User7
        User8
        User9
    End Enum
    Public Enum FilterCondition
        [Default]
        Contains
        StartsWith
        [Equals]
        [Like]
    End Enum
    Public Enum ShowEditorMode
        [Default]
    End Enum

    Public Class EditValueChangedEventArgs
        Inherits RoutedEventArgs
        Public Sub New(oldValue As Object, newValue As Object)
            Me.OldValue = oldValue : Me.NewValue = newValue
        End Sub
        Public ReadOnly Property OldValue As Object
        Public ReadOnly Property NewValue As Object
    End Class
    Public Delegate Sub EditValueChangedEventHandler(sender As Object, e As EditValueChangedEventArgs)

    Public Class EditValueChangingEventArgs
        Inherits EditValueChangedEventArgs
        Public Sub New(oldValue As Object, newValue As Object)
            MyBase.New(oldValue, newValue)
        End Sub
        Public Property IsCancel As Boolean
    End Class
    Public Delegate Sub EditValueChangingEventHandler(sender As Object, e As EditValueChangingEventArgs)

    Public Class ValidationEventArgs
        Inherits RoutedEventArgs
        Public Sub New(value As Object)
            Me.Value = value
        End Sub
        Public ReadOnly Property Value As Object
        Public Property IsValid As Boolean = True
        Public Property ErrorContent As Object
        Public Property ErrorType As ErrorType = ErrorType.Default
        Public Sub SetError(errorContent As Object, Optional errorType As ErrorType = ErrorType.Default)
            IsValid = False : Me.ErrorContent = errorContent : Me.ErrorType = errorType
        End Sub
    End Class
    Public Delegate Sub ValidationEventHandler(sender As Object, e As ValidationEventArgs)

    Public Class BaseEdit
        Inherits Control
        Public Shared ReadOnly EditValueProperty As DependencyProperty = Registra("EditValue", GetType(Object), GetType(BaseEdit), twoWay:=True, changed:=Sub(d, e) CType(d, BaseEdit).OnEditValueChanged(e.OldValue, e.NewValue))
        Public Shared ReadOnly IsReadOnlyProperty As DependencyProperty = Registra("IsReadOnly", GetType(Boolean), GetType(BaseEdit))
        Public Shared ReadOnly ReadOnlyProperty As DependencyProperty = Registra("ReadOnly", GetType(Boolean), GetType(BaseEdit), changed:=Sub(d, e) d.SetValue(IsReadOnlyProperty, e.NewValue))
        Public Shared ReadOnly ShowEditorProperty As DependencyProperty = RegistraAdjunta("ShowEditor", GetType(Boolean), GetType(BaseEdit), True)
        Public Shared Function GetShowEditor(o As DependencyObject) As Boolean
            Return o.GetValue(ShowEditorProperty)
        End Function
        Public Shared Sub SetShowEditor(o As DependencyObject, v As Boolean)
            o.SetValue(ShowEditorProperty, v)
        End Sub
        Public Event EditValueChanged As EditValueChangedEventHandler
        Public Event EditValueChanging As EditValueChangingEventHandler
        Public Event Validate As ValidationEventHandler
        Private changing As Boolean
        Public Property EditValue As Object
            Get
                Return GetValue(EditValueProperty)
            End Get
            Set(value As Object)
                Dim old = EditValue
                If Not changing AndAlso Not Equals(old, value) Then
                    Dim ca As New EditValueChangingEventArgs(old, value)
                    RaiseEvent EditValueChanging(Me, ca)
                    If ca.IsCancel Then Return
                End If
                SetValue(EditValueProperty, value)
            End Set
        End Property
        Protected Overridable Sub OnEditValueChanged(oldValue As Object, newValue As Object)
            RaiseEvent EditValueChanged(Me, New EditValueChangedEventArgs(oldValue, newValue))
        End Sub
        Public Property IsReadOnly As Boolean
            Get
                Return GetValue(IsReadOnlyProperty)
            End Get
            Set(value As Boolean)
                SetValue(IsReadOnlyProperty, value)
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
        Public Property EditMode As EditMode
        Public Property ShowBorder As Boolean = True
        ''' <summary>
        ''' Ignored in this stub: a TextEdit's buttons are drawn whatever this holds, while
        ''' DevExpress hides them when it is False.
        ''' </summary>
        Public Property ShowEditorButtons As Boolean = True
        ''' <summary>
        ''' These three are ignored here. This stub validates only on Enter or on leaving an edited
        ''' editor, and an invalid value never keeps the focus, where DevExpress's WaitForValidValue
        ''' holds it in the editor.
        ''' </summary>
        Public Property ValidateOnEnterKeyPressed As Boolean
        Public Property ValidateOnTextInput As Boolean = True
        Public Property InvalidValueBehavior As Validation.InvalidValueBehavior
        ''' <summary>
        ''' Stored but not applied. The shown text is the value's plain Convert.ToString in the
        ''' current culture, where DevExpress formats it with this string.
        ''' </summary>
        Public Property DisplayFormatString As String
        Public Property IsFloatingRootItem As Boolean
        Public Property UpdateSourceTrigger As System.Windows.Data.UpdateSourceTrigger
        Public Property StyleSettings As Object
        ' Validate runs on the value being edited (a text editor's typed text is not in EditValue yet), then that value is
        ' posted. A handler that sets the bound field meanwhile (a computed value, another record) wins over it, one that
        ' only clears it (resetting the values that go with it) does not; an invalid value is not posted and the binding is marked invalid (WPF's red border) until a valid one is.
        Private validando As Boolean, alEntrar As Object
        Public Function DoValidate() As Boolean
            If validando Then Return True
            validando = True
            Try
                Dim b = BindingOperations.GetBindingExpression(Me, EditValueProperty)
                Dim origen = b?.ResolvedSource, antes = Fuente(b)
                Dim e As New ValidationEventArgs(ValorEditado)
                RaiseEvent Validate(Me, e)
                If b IsNot Nothing AndAlso (b.ResolvedSource IsNot origen OrElse Fuente(b) IsNot Nothing AndAlso Not Equals(Fuente(b), antes)) Then
                    If Not b.IsDirty Then b.UpdateTarget()
                    Descarta()
                ElseIf e.IsValid Then
                    Publica()
                End If
                If b IsNot Nothing AndAlso e.IsValid Then System.Windows.Controls.Validation.ClearInvalid(b)
                If b IsNot Nothing AndAlso Not e.IsValid Then System.Windows.Controls.Validation.MarkInvalid(b, New ValidationError(New ExceptionValidationRule, b, e.ErrorContent, Nothing))
                alEntrar = EditValue
                Return e.IsValid
            Finally
                validando = False
            End Try
        End Function
        ' The bound field's value as it stands (Nothing when it can't be read).
        Private Shared Function Fuente(b As BindingExpression) As Object
            If b?.ResolvedSource Is Nothing OrElse String.IsNullOrEmpty(b.ResolvedSourcePropertyName) Then Return Nothing
            Return ComponentModel.TypeDescriptor.GetProperties(b.ResolvedSource)(b.ResolvedSourcePropertyName)?.GetValue(b.ResolvedSource)
        End Function
        Friend Overridable ReadOnly Property ValorEditado As Object
            Get
                Return EditValue
            End Get
        End Property
        Friend Overridable ReadOnly Property Editado As Boolean
            Get
                Return False
            End Get
        End Property
        Friend Overridable Sub Publica()
        End Sub
        Friend Overridable Sub Descarta()
        End Sub
        ' The value is committed, and validated, when the focus leaves the editor or Enter is pressed in it, if it was
        ' edited since the editor got the focus. On leaving, just after the focus has moved (a handler may open a dialog),
        ' still before the next input (the click on the button that took the focus).
        Protected Overrides Sub OnIsKeyboardFocusWithinChanged(e As DependencyPropertyChangedEventArgs)
            MyBase.OnIsKeyboardFocusWithinChanged(e)
            If CBool(e.NewValue) Then
                alEntrar = EditValue
            ElseIf Editado OrElse Not Equals(EditValue, alEntrar) Then
                Dispatcher.BeginInvoke(New Action(Sub() DoValidate()))
            End If
        End Sub
        Protected Overrides Sub OnKeyDown(e As KeyEventArgs)
            MyBase.OnKeyDown(e)
            If e.Key = Key.Enter AndAlso (Editado OrElse Not Equals(EditValue, alEntrar)) Then DoValidate()
        End Sub
        ' The editor works in the program's culture, as Text shows EditValue: the bindings on it convert typed numbers and
        ' dates in that culture (WPF would take en-US).
        Public Sub New()
            Language = XmlLanguage.GetLanguage(Globalization.CultureInfo.CurrentCulture.IetfLanguageTag)
        End Sub
        ' The focus given to the editor (Focus()) goes on to the control its template draws.
        Protected Overrides Sub OnGotKeyboardFocus(e As KeyboardFocusChangedEventArgs)
            MyBase.OnGotKeyboardFocus(e)
            If e.NewFocus IsNot Me Then Return
            Dim parte = {"PART_Texto", "PART_Clave", "PART_Lista", "PART_Fecha", "PART_Casilla"}.Select(Function(n) TryCast(GetTemplateChild(n), UIElement)).FirstOrDefault(Function(x) x IsNot Nothing)
            parte?.Focus()
        End Sub
    End Class

    Public Class TextEditBase
        Inherits BaseEdit
        Public Shared ReadOnly TextProperty As DependencyProperty = Registra("Text", GetType(String), GetType(TextEditBase), twoWay:=True, changed:=Sub(d, e) CType(d, TextEditBase).SyncFromText())
        ' Drawn as a TextBox on Text (which follows EditValue).
        Private Shared ReadOnly PlantillaTexto As ControlTemplate = Plantilla(GetType(TextEditBase), Parte(GetType(TextBox), "PART_Texto",
            TextBox.TextProperty, Enlace("Text", True), TextBox.IsReadOnlyProperty, Enlace("IsReadOnly")))
        Public Sub New()
            Template = PlantillaTexto
            IsTabStop = False
        End Sub
        Public Overrides Sub OnApplyTemplate()
            MyBase.OnApplyTemplate()
            Dim tb = TryCast(GetTemplateChild("PART_Texto"), TextBox)
            If tb Is Nothing Then Return
            tb.MaxLength = MaxLength
            tb.TextWrapping = TextWrapping
            tb.AcceptsReturn = AcceptsReturn
            If Not IsTextEditable Then tb.IsReadOnly = True
        End Sub
        Private sync As Boolean
        Public Property Text As String
            Get
                Return GetValue(TextProperty)
            End Get
            Set(value As String)
                SetValue(TextProperty, value)
            End Set
        End Property
        ' Text typed in the editor (it has the focus) waits in Text for the commit (BaseEdit.DoValidate); other changes
        ' go to EditValue at once.
        Private pendiente As Boolean
        Private Sub SyncFromText()
            If sync Then Return
            If IsKeyboardFocusWithin Then pendiente = True : Return
            sync = True
            Try
                EditValue = Text
            Finally
                sync = False
            End Try
        End Sub
        Friend Overrides ReadOnly Property ValorEditado As Object
            Get
                Return If(pendiente, Text, EditValue)
            End Get
        End Property
        Friend Overrides ReadOnly Property Editado As Boolean
            Get
                Return pendiente
            End Get
        End Property
        Friend Overrides Sub Publica()
            If Not pendiente Then Return
            pendiente = False
            sync = True
            Try
                EditValue = Text
            Finally
                sync = False
            End Try
        End Sub
        Friend Overrides Sub Descarta()
            If Not pendiente Then Return
            pendiente = False
            sync = True
            Try
                Text = If(EditValue Is Nothing, "", Convert.ToString(EditValue))
            Finally
                sync = False
            End Try
        End Sub
        Protected Overrides Sub OnEditValueChanged(oldValue As Object, newValue As Object)
            If Not sync Then
                pendiente = False
                sync = True
                Try
                    Text = If(newValue Is Nothing, "", Convert.ToString(newValue))
                Finally
                    sync = False
                End Try
            End If
            MyBase.OnEditValueChanged(oldValue, newValue)
        End Sub
        Public ReadOnly Property EditText As String
            Get
                Return Text
            End Get
        End Property
        Public Property MaxLength As Integer
        Public Property TextWrapping As TextWrapping
        Public Property AcceptsReturn As Boolean
        ''' <summary>
        ''' Mask, MaskType and MaskUseAsDisplayFormat are stored but not applied, so any text can be
        ''' typed, with none of DevExpress's masked input or masked display.
        ''' </summary>
        Public Property Mask As String
        Public Property MaskType As MaskType
        Public Property MaskUseAsDisplayFormat As Boolean
        Public Property IsTextEditable As Boolean = True
        ''' <summary>
        ''' Empty in this stub, so nothing is selected, while DevExpress selects all of the editor's
        ''' text.
        ''' </summary>
        Public Sub SelectAll()
        End Sub
    End Class

    Public Class TextEdit
        Inherits TextEditBase
        Public ReadOnly Property Buttons As New ButtonInfoCollection
        ' Drawn as TextEditBase's TextBox with the Buttons on its right (PART_Botones, filled in OnApplyTemplate).
        Private Shared ReadOnly PlantillaBotones As ControlTemplate = HazPlantilla()
        Private Shared Function HazPlantilla() As ControlTemplate
            Dim panel As New FrameworkElementFactory(GetType(DockPanel))
            Dim botones = Parte(GetType(StackPanel), "PART_Botones")
            botones.SetValue(StackPanel.OrientationProperty, Orientation.Horizontal)
            botones.SetValue(DockPanel.DockProperty, Dock.Right)
            panel.AppendChild(botones)
            panel.AppendChild(Parte(GetType(TextBox), "PART_Texto", TextBox.TextProperty, Enlace("Text", True), TextBox.IsReadOnlyProperty, Enlace("IsReadOnly")))
            Return Plantilla(GetType(TextEdit), panel)
        End Function
        Private botones As Panel
        Public Sub New()
            Template = PlantillaBotones
        End Sub
        ' Each ButtonInfo is a Button showing its Content (else a sign for its GlyphKind) that runs its Command and
        ' raises its Click.
        Public Overrides Sub OnApplyTemplate()
            MyBase.OnApplyTemplate()
            If botones IsNot Nothing Then
                For Each b As UIElement In botones.Children
                    BindingOperations.ClearAllBindings(b)
                Next
                botones.Children.Clear()
            End If
            botones = TryCast(GetTemplateChild("PART_Botones"), Panel)
            If botones Is Nothing Then Return
            For Each bi In Buttons
                Dim i = TryCast(bi, ButtonInfo)
                Dim b = Boton(Signo(bi.GlyphKind), If(i Is Nothing, Nothing, New Action(AddressOf i.Pulsa)))
                b.Margin = bi.Margin
                b.SetBinding(FrameworkElement.ToolTipProperty, New Binding("ToolTip") With {.Source = bi})
                If i IsNot Nothing Then
                    b.SetBinding(ContentControl.ContentProperty, New Binding("Content") With {.Source = i, .TargetNullValue = Signo(bi.GlyphKind)})
                    b.SetBinding(ButtonBase.CommandProperty, New Binding("Command") With {.Source = i})
                End If
            Next
        End Sub
        Friend Function Boton(contenido As Object, pulsado As Action) As Button
            Dim b As New Button With {.Content = contenido, .MinWidth = 20, .Focusable = False}
            If pulsado IsNot Nothing Then AddHandler b.Click, Sub() pulsado()
            botones?.Children.Add(b)
            Return b
        End Function
        Friend ReadOnly Property TieneBotones As Boolean
            Get
                Return botones IsNot Nothing
            End Get
        End Property
        ''' <summary>
        ''' Buttons show a plain character per glyph kind, not DevExpress's glyph images; kinds not
        ''' listed here, User among them, show "...".
        ''' </summary>
        Friend Shared Function Signo(g As GlyphKind) As String
            Select Case g
                Case GlyphKind.Cancel : Return "X"
                Case GlyphKind.Plus : Return "+"
                Case GlyphKind.Minus : Return "-"
                Case GlyphKind.Search : Return "?"
                Case GlyphKind.Info : Return "i"
                Case GlyphKind.Up : Return "^"
                Case GlyphKind.Down, GlyphKind.DropDown : Return "v"
                Case GlyphKind.Left, GlyphKind.PrevPage : Return "<"
                Case GlyphKind.Right, GlyphKind.NextPage : Return ">"
                Case Else : Return "..."
            End Select
        End Function
    End Class

    <ContentProperty("Buttons")>
    Public Class ButtonEdit
        Inherits TextEdit
        Public Event DefaultButtonClick As RoutedEventHandler
        Public Property AllowDefaultButton As Boolean = True
        Public Property ClipboardCopyMode As ClipboardMode
        Public Property IsEditable As Boolean = True
        Public Property ShowSizeGrip As Boolean
        ''' <summary>
        ''' Stored only: no popup is drawn in this stub, while DevExpress shows this template in a
        ''' drop-down.
        ''' </summary>
        Public Property PopupContentTemplate As ControlTemplate
        Protected Sub RaiseDefaultButtonClick()
            RaiseEvent DefaultButtonClick(Me, New RoutedEventArgs())
        End Sub
        ' With AllowDefaultButton, a last button (...) raises DefaultButtonClick; a SpinEdit has none.
        Public Overrides Sub OnApplyTemplate()
            MyBase.OnApplyTemplate()
            If TieneBotones AndAlso AllowDefaultButton AndAlso Not TypeOf Me Is SpinEdit Then Boton("...", AddressOf RaiseDefaultButtonClick)
        End Sub
    End Class

    Public Class PopupBaseEdit
        Inherits ButtonEdit
    End Class

    Public Class LookUpEditBase
        Inherits PopupBaseEdit
        Public Shared ReadOnly ItemsSourceProperty As DependencyProperty = Registra("ItemsSource", GetType(Object), GetType(LookUpEditBase))
        Public Shared ReadOnly SelectedItemProperty As DependencyProperty = Registra("SelectedItem", GetType(Object), GetType(LookUpEditBase), twoWay:=True, changed:=Sub(d, e) CType(d, LookUpEditBase).Elige(True))
        ''' <summary>
        ''' SelectedIndex is never kept in step with the list in this stub. It stays -1 unless set,
        ''' and setting it chooses nothing, unlike DevExpress.
        ''' </summary>
        Public Shared ReadOnly SelectedIndexProperty As DependencyProperty = Registra("SelectedIndex", GetType(Integer), GetType(LookUpEditBase), -1, True)
        ' Drawn as a ComboBox on ItemsSource (Items when it has none), its choice two-way on EditValue (set in OnApplyTemplate)
        ' and kept in step with SelectedItem both ways (Elige, and the list's SelectionChanged).
        Private Shared ReadOnly PlantillaLista As ControlTemplate = Plantilla(GetType(LookUpEditBase), Parte(GetType(ComboBox), "PART_Lista",
            ItemsControl.ItemsSourceProperty, Elementos(), UIElement.IsEnabledProperty, Enlace("IsReadOnly", conversor:=New Niega)))
        ' A checked combo (StyleSettings CheckedComboBoxStyleSettings) is drawn as a ListBox whose items are ticked (several
        ' at once); its EditValue is the List(Of Object) of the ticked items' values (ValueMember), as the checked combo gives.
        Private Shared ReadOnly PlantillaMarcas As ControlTemplate = Plantilla(GetType(LookUpEditBase), Parte(GetType(ListBox), "PART_Lista",
            ItemsControl.ItemsSourceProperty, Elementos(), UIElement.IsEnabledProperty, Enlace("IsReadOnly", conversor:=New Niega)))
        Private marcando As Boolean
        Private lista As Selector
        Public Sub New()
            Template = PlantillaLista
            AddHandler Items.CollectionChanged, Sub() If lista IsNot Nothing Then BindingOperations.GetMultiBindingExpression(lista, ItemsControl.ItemsSourceProperty)?.UpdateTarget()
        End Sub
        Public Overrides Sub OnApplyTemplate()
            MyBase.OnApplyTemplate()
            lista = TryCast(GetTemplateChild("PART_Lista"), Selector)
            If lista Is Nothing Then Return
            If TypeOf StyleSettings Is CheckedComboBoxStyleSettings Then
                If TypeOf lista Is ComboBox Then Template = PlantillaMarcas : Return
                CType(lista, ListBox).SelectionMode = SelectionMode.Multiple
                lista.DisplayMemberPath = DisplayMember
                Marca()
                AddHandler lista.SelectionChanged, Sub() If Not marcando Then marcando = True : EditValue = CType(lista, ListBox).SelectedItems.Cast(Of Object).Select(AddressOf Valor).ToList : marcando = False
                AddHandler CType(lista.Items, Specialized.INotifyCollectionChanged).CollectionChanged, Sub() Marca()
                AddHandler EditValueChanged, Sub() Marca()
                Return
            End If
            ' An ItemsControl takes DisplayMemberPath or ItemTemplate, never both.
            If ItemTemplate IsNot Nothing Then lista.ItemTemplate = ItemTemplate Else lista.DisplayMemberPath = DisplayMember
            lista.SelectedValuePath = ValueMember
            lista.SetBinding(If(String.IsNullOrEmpty(ValueMember), Selector.SelectedItemProperty, Selector.SelectedValueProperty), Enlace("EditValue", True))
            Elige()
            AddHandler lista.SelectionChanged, Sub() If Not Equals(SelectedItem, lista.SelectedItem) Then SetCurrentValue(SelectedItemProperty, lista.SelectedItem)
            AddHandler CType(lista.Items, Specialized.INotifyCollectionChanged).CollectionChanged, Sub() Elige()
        End Sub
        Private Sub Marca()
            Dim lb = TryCast(lista, ListBox), valores = TryCast(EditValue, IEnumerable)
            If lb Is Nothing OrElse marcando Then Return
            marcando = True
            lb.SelectedItems.Clear()
            If valores IsNot Nothing Then
                For Each i In lb.Items
                    If valores.Cast(Of Object).Any(Function(v) Equals(v, Valor(i))) Then lb.SelectedItems.Add(i)
                Next
            End If
            marcando = False
        End Sub
        Private Function Valor(i As Object) As Object
            Return If(String.IsNullOrEmpty(ValueMember) OrElse i Is Nothing, i, i.GetType.GetProperty(ValueMember)?.GetValue(i))
        End Function
        ' The list shows SelectedItem as chosen (once it holds it); an empty SelectedItem clears the choice only when it was
        ' set so (vacia), not when the list is drawn or filled.
        Private Sub Elige(Optional vacia As Boolean = False)
            If lista Is Nothing OrElse Equals(lista.SelectedItem, SelectedItem) Then Return
            If SelectedItem IsNot Nothing OrElse vacia Then lista.SetCurrentValue(Selector.SelectedItemProperty, SelectedItem)
        End Sub
        Public Property ItemsSource As Object
            Get
                Return GetValue(ItemsSourceProperty)
            End Get
            Set(value As Object)
                SetValue(ItemsSourceProperty, value)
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
        Public Property SelectedIndex As Integer
            Get
                Return GetValue(SelectedIndexProperty)
            End Get
            Set(value As Integer)
                SetValue(SelectedIndexProperty, value)
            End Set
        End Property
        Public Property SelectedValue As Object
            Get
                Return EditValue
            End Get
            Set(value As Object)
                EditValue = value
            End Set
        End Property
        Public ReadOnly Property Items As New ObservableCollection(Of Object)
        Public Property DisplayMember As String
        Public Property ValueMember As String
        ''' <summary>
        ''' AutoComplete, ImmediatePopup, IncrementalFiltering and FilterCondition are stored but
        ''' ignored: the list neither filters nor completes typed text as DevExpress's does.
        ''' </summary>
        Public Property AutoComplete As Boolean
        Public Property ImmediatePopup As Boolean
        Public Property IncrementalFiltering As Boolean?
        Public Property ShowCustomItems As Boolean?
        Public Property ItemTemplate As DataTemplate
        Public Property FilterCondition As FilterCondition
    End Class

    <ContentProperty("Items")>
    Public Class ComboBoxEdit
        Inherits LookUpEditBase
    End Class

    Public Class ComboBoxEditItem
        Inherits ContentControl
    End Class

    Public Class DateEdit
        Inherits PopupBaseEdit
        Public Shared ReadOnly DateTimeProperty As DependencyProperty = Registra("DateTime", GetType(DateTime), GetType(DateEdit), twoWay:=True, changed:=Sub(d, e) CType(d, DateEdit).EditValue = e.NewValue)
        ' Drawn as a DatePicker on EditValue.
        Private Shared ReadOnly PlantillaFecha As ControlTemplate = Plantilla(GetType(DateEdit), Parte(GetType(DatePicker), "PART_Fecha",
            DatePicker.SelectedDateProperty, Enlace("EditValue", True), UIElement.IsEnabledProperty, Enlace("IsReadOnly", conversor:=New Niega)))
        Public Sub New()
            Template = PlantillaFecha
        End Sub
        Public Property DateTime As DateTime
            Get
                Return If(TypeOf EditValue Is DateTime, CType(EditValue, DateTime), GetValue(DateTimeProperty))
            End Get
            Set(value As DateTime)
                SetValue(DateTimeProperty, value)
            End Set
        End Property
        ''' <summary>
        ''' MinValue, MaxValue, AllowNullInput and ClipValue never reach the DatePicker, so any date
        ''' can be picked, where DevExpress limits it by them.
        ''' </summary>
        Public Property MinValue As DateTime
        Public Property MaxValue As DateTime
        Public Property AllowNullInput As Boolean = True
        Public Property ClipValue As Boolean
        Public Property NullValueButtonPlacement As NullValueButtonPlacement?
    End Class

    Public Class SpinEdit
        Inherits ButtonEdit
        Public Property Value As Decimal
            Get
                Return If(EditValue Is Nothing, 0D, Convert.ToDecimal(EditValue))
            End Get
            Set(v As Decimal)
                EditValue = v
            End Set
        End Property
        ''' <summary>
        ''' No spin buttons are drawn, and MinValue and MaxValue are not enforced here, unlike the
        ''' DevExpress SpinEdit, which spins the value and keeps it within them. IsFloatValue is
        ''' ignored too.
        ''' </summary>
        Public Property MinValue As Decimal?
        Public Property MaxValue As Decimal?
        Public Property IsFloatValue As Boolean
    End Class

    Public Class PasswordBoxEdit
        Inherits TextEditBase
        ''' <summary>
        ''' Ignored in this stub: focusing the box does not select its content.
        ''' </summary>
        Public Property SelectAllOnGotFocus As Boolean
        ' Drawn as a PasswordBox; its Password can't be bound, so each change is copied to Text (and so EditValue).
        Private Shared ReadOnly PlantillaClave As ControlTemplate = Plantilla(GetType(PasswordBoxEdit), Parte(GetType(PasswordBox), "PART_Clave"))
        Private clave As PasswordBox
        Public Sub New()
            Template = PlantillaClave
        End Sub
        Public Overrides Sub OnApplyTemplate()
            MyBase.OnApplyTemplate()
            If clave IsNot Nothing Then RemoveHandler clave.PasswordChanged, AddressOf ClaveCambiada
            clave = TryCast(GetTemplateChild("PART_Clave"), PasswordBox)
            If clave Is Nothing Then Return
            clave.Password = If(Text, "")
            AddHandler clave.PasswordChanged, AddressOf ClaveCambiada
        End Sub
        Private Sub ClaveCambiada(sender As Object, e As RoutedEventArgs)
            If Text <> clave.Password Then Text = clave.Password
        End Sub
        Protected Overrides Sub OnEditValueChanged(oldValue As Object, newValue As Object)
            MyBase.OnEditValueChanged(oldValue, newValue)
            If clave IsNot Nothing AndAlso clave.Password <> If(Text, "") Then clave.Password = If(Text, "")
        End Sub
    End Class

    Public Class CheckEdit
        Inherits BaseEdit
        Public Shared ReadOnly IsCheckedProperty As DependencyProperty = Registra("IsChecked", GetType(Boolean?), GetType(CheckEdit), False, True, Sub(d, e) CType(d, CheckEdit).EditValue = e.NewValue)
        Public Shared ReadOnly CheckedEvent As RoutedEvent = EventManager.RegisterRoutedEvent("Checked", RoutingStrategy.Bubble, GetType(RoutedEventHandler), GetType(CheckEdit))
        Public Shared ReadOnly UncheckedEvent As RoutedEvent = EventManager.RegisterRoutedEvent("Unchecked", RoutingStrategy.Bubble, GetType(RoutedEventHandler), GetType(CheckEdit))
        ' Drawn as a CheckBox on IsChecked (which follows EditValue).
        Private Shared ReadOnly PlantillaCasilla As ControlTemplate = Plantilla(GetType(CheckEdit), Parte(GetType(CheckBox), "PART_Casilla",
            ToggleButton.IsCheckedProperty, Enlace("IsChecked", True), UIElement.IsEnabledProperty, Enlace("IsReadOnly", conversor:=New Niega)))
        Public Sub New()
            Template = PlantillaCasilla
            IsTabStop = False
        End Sub
        Public Overrides Sub OnApplyTemplate()
            MyBase.OnApplyTemplate()
            Dim cb = TryCast(GetTemplateChild("PART_Casilla"), CheckBox)
            If cb Is Nothing Then Return
            cb.Content = Content
            cb.IsThreeState = IsThreeState
        End Sub
        Public Custom Event Checked As RoutedEventHandler
            AddHandler(value As RoutedEventHandler)
                [AddHandler](CheckedEvent, value)
            End AddHandler
            RemoveHandler(value As RoutedEventHandler)
                [RemoveHandler](CheckedEvent, value)
            End RemoveHandler
            RaiseEvent(sender As Object, e As RoutedEventArgs)
            End RaiseEvent
        End Event
        Public Custom Event Unchecked As RoutedEventHandler
            AddHandler(value As RoutedEventHandler)
                [AddHandler](UncheckedEvent, value)
            End AddHandler
            RemoveHandler(value As RoutedEventHandler)
                [RemoveHandler](UncheckedEvent, value)
            End RemoveHandler
            RaiseEvent(sender As Object, e As RoutedEventArgs)
            End RaiseEvent
        End Event
        Public Property IsChecked As Boolean?
            Get
                Return GetValue(IsCheckedProperty)
            End Get
            Set(value As Boolean?)
                SetValue(IsCheckedProperty, value)
            End Set
        End Property
        Protected Overrides Sub OnEditValueChanged(oldValue As Object, newValue As Object)
            Dim b As Boolean? = If(newValue Is Nothing, CType(Nothing, Boolean?), CBool(newValue))
            If Not Equals(IsChecked, b) Then IsChecked = b
            MyBase.OnEditValueChanged(oldValue, newValue)
            If b.HasValue Then [RaiseEvent](New RoutedEventArgs(If(b.Value, CheckedEvent, UncheckedEvent), Me))
        End Sub
        Public Property Content As Object
        Public Property IsThreeState As Boolean
        Public Property AllowGrayed As Boolean
        Public Property ShowSizeGrip As Boolean
    End Class

    Public Class ListBoxEdit
        Inherits LookUpEditBase
        ' Drawn as a ListBox, as LookUpEditBase draws its ComboBox.
        Private Shared ReadOnly PlantillaListBox As ControlTemplate = Plantilla(GetType(ListBoxEdit), Parte(GetType(ListBox), "PART_Lista",
            ItemsControl.ItemsSourceProperty, Elementos(), UIElement.IsEnabledProperty, Enlace("IsReadOnly", conversor:=New Niega)))
        Public Sub New()
            Template = PlantillaListBox
        End Sub
    End Class

    Public Class ButtonInfoCollection
        Inherits ObservableCollection(Of ButtonInfoBase)
    End Class

    Public Class ButtonInfoBase
        Inherits FrameworkContentElement
        Public Property Margin As Thickness
        ''' <summary>
        ''' IsLeft, IsDefaultButton and ButtonInfo's Image are ignored. Every button is drawn on the
        ''' right with its Content or glyph sign, where DevExpress puts IsLeft buttons on the left
        ''' and can show an image.
        ''' </summary>
        Public Property IsLeft As Boolean
        Public Property IsDefaultButton As Boolean
        Public Property GlyphKind As GlyphKind
    End Class

    Public Class ButtonInfo
        Inherits ButtonInfoBase
        Public Shared ReadOnly ClearCommand As ICommand = New RoutedCommand("Clear", GetType(ButtonInfo))
        Public Shared ReadOnly CommandProperty As DependencyProperty = Registra("Command", GetType(ICommand), GetType(ButtonInfo))
        Public Shared ReadOnly ContentProperty As DependencyProperty = Registra("Content", GetType(Object), GetType(ButtonInfo))
        Public Event Click As RoutedEventHandler
        Public Property Command As ICommand
            Get
                Return GetValue(CommandProperty)
            End Get
            Set(value As ICommand)
                SetValue(CommandProperty, value)
            End Set
        End Property
        Public Property Content As Object
            Get
                Return GetValue(ContentProperty)
            End Get
            Set(value As Object)
                SetValue(ContentProperty, value)
            End Set
        End Property
        Public Property Image As ImageSource
        Public Property IsTabStop As Boolean = True
        Friend Sub Pulsa()
            RaiseEvent Click(Me, New RoutedEventArgs())
        End Sub
    End Class

    Public Class CommandButtonInfo
        Inherits ButtonInfo
    End Class

    Public Class BaseEditStyleSettings
        Inherits DependencyObject
    End Class
    Public Class SearchComboBoxStyleSettings
        Inherits BaseEditStyleSettings
    End Class
    Public Class CheckedComboBoxStyleSettings
        Inherits BaseEditStyleSettings
    End Class
    Public Class RadioListComboBoxEditStyleSettings
        Inherits BaseEditStyleSettings
    End Class
    Public Class RadioListBoxEditStyleSettings
        Inherits BaseEditStyleSettings
    End Class

    Public Class FormatInfo
        Inherits DependencyObject
        Public Shared ReadOnly ForegroundProperty As DependencyProperty = Registra("Foreground", GetType(Brush), GetType(FormatInfo))
        Public Property Foreground As Brush
            Get
                Return GetValue(ForegroundProperty)
            End Get
            Set(value As Brush)
                SetValue(ForegroundProperty, value)
            End Set
        End Property
    End Class

    ' The plain visuals of the editors, built in code: each template is one WPF control (the part) bound to the
    ' editor's own properties.
    Friend Module Plantillas
        Function Enlace(ruta As String, Optional dosVias As Boolean = False, Optional conversor As IValueConverter = Nothing) As Binding
            Return New Binding(ruta) With {.RelativeSource = RelativeSource.TemplatedParent, .Mode = If(dosVias, BindingMode.TwoWay, BindingMode.OneWay),
                .UpdateSourceTrigger = UpdateSourceTrigger.PropertyChanged, .Converter = conversor}
        End Function
        ' A part of the given type and name; pares: a property, then the binding it takes, and so on.
        Function Parte(tipo As Type, nombre As String, ParamArray pares() As Object) As FrameworkElementFactory
            Dim f As New FrameworkElementFactory(tipo, nombre)
            For i = 0 To pares.Length - 2 Step 2
                f.SetBinding(CType(pares(i), DependencyProperty), CType(pares(i + 1), BindingBase))
            Next
            Return f
        End Function
        Function Plantilla(destino As Type, raiz As FrameworkElementFactory) As ControlTemplate
            Return New ControlTemplate(destino) With {.VisualTree = raiz}
        End Function
        ' A list's items: ItemsSource (a DataTable's list for a DataTable), else the editor's Items, a ComboBoxEditItem
        ' giving its Content.
        Function Elementos() As MultiBinding
            Dim m As New MultiBinding With {.Converter = New ListaDe}
            m.Bindings.Add(New Binding("ItemsSource") With {.RelativeSource = RelativeSource.TemplatedParent})
            m.Bindings.Add(New Binding("Items") With {.RelativeSource = RelativeSource.TemplatedParent})
            Return m
        End Function
    End Module

    Friend Class ListaDe
        Implements IMultiValueConverter
        Public Function Convert(values() As Object, targetType As Type, parameter As Object, culture As Globalization.CultureInfo) As Object Implements IMultiValueConverter.Convert
            Dim s = values(0)
            If TypeOf s Is ComponentModel.IListSource Then Return CType(s, ComponentModel.IListSource).GetList()
            If TypeOf s Is IEnumerable Then Return s
            If TypeOf values(1) Is IEnumerable Then Return CType(values(1), IEnumerable).Cast(Of Object)().Select(Function(i) If(TypeOf i Is ComboBoxEditItem, CType(i, ComboBoxEditItem).Content, i)).ToList()
            Return Nothing
        End Function
        Public Function ConvertBack(value As Object, targetTypes() As Type, parameter As Object, culture As Globalization.CultureInfo) As Object() Implements IMultiValueConverter.ConvertBack
            Return Nothing
        End Function
    End Class

    Friend Class Niega
        Implements IValueConverter
        Public Function Convert(value As Object, targetType As Type, parameter As Object, culture As Globalization.CultureInfo) As Object Implements IValueConverter.Convert
            Return Not Equals(value, True)
        End Function
        Public Function ConvertBack(value As Object, targetType As Type, parameter As Object, culture As Globalization.CultureInfo) As Object Implements IValueConverter.ConvertBack
            Return Not Equals(value, True)
        End Function
    End Class
End Namespace

Namespace DevExpress.Xpf.Editors.Settings
    Public Class BaseEditSettings
        Inherits FrameworkContentElement
        Public Shared ReadOnly DisplayTextConverterProperty As DependencyProperty = Registra("DisplayTextConverter", GetType(System.Windows.Data.IValueConverter), GetType(BaseEditSettings))
        Public Property DisplayTextConverter As System.Windows.Data.IValueConverter
            Get
                Return GetValue(DisplayTextConverterProperty)
            End Get
            Set(value As System.Windows.Data.IValueConverter)
                SetValue(DisplayTextConverterProperty, value)
            End Set
        End Property
        Public Property DisplayFormat As String
        Public Property IsEnabled As Boolean = True
        Public Property ValidateOnEnterKeyPressed As Boolean
        Public Property ValidateOnTextInput As Boolean = True
        Public Property HorizontalContentAlignment As HorizontalAlignment
    End Class

    Public Class TextEditSettings
        Inherits BaseEditSettings
        Public Property TextWrapping As TextWrapping
        Public Property Mask As String
        Public Property MaskType As MaskType
        Public Property MaskUseAsDisplayFormat As Boolean
        Public Property MaskCaseSensitive As Boolean = True
        Public Property MaskIgnoreBlank As Boolean = True
        Public Property MaskSaveLiteral As Boolean = True
        Public Property MaskShowPlaceHolders As Boolean = True
        Public Property MaxLength As Integer
    End Class

    Public Class MemoEditSettings
        Inherits TextEditSettings
        Public Property Height As Double
    End Class

    Public Class HyperlinkEditSettings
        Inherits TextEditSettings
        Public Property OpenHyperlinkOnClick As Boolean = True
    End Class

    <ContentProperty("Buttons")>
    Public Class ButtonEditSettings
        Inherits TextEditSettings
        Public Event DefaultButtonClick As RoutedEventHandler
        Public ReadOnly Property Buttons As New ButtonInfoCollection
        Public Property AllowDefaultButton As Boolean = True
        Public Property IsTextEditable As Boolean = True
        Public Property ForceValidate As Boolean
        Public Property ValidateOnTextInputChanged As Boolean
        Public Property NullValueButtonPlacement As NullValueButtonPlacement?
        Friend Sub PulsaPorDefecto()
            RaiseEvent DefaultButtonClick(Me, New RoutedEventArgs())
        End Sub
    End Class

    Public Class PopupBaseEditSettings
        Inherits ButtonEditSettings
        Public Property PopupMinWidth As Double
        Public Property ShowPopupShadow As Boolean = True
        Public Property ClosePopupOnLostFocus As Boolean = True
    End Class

    Public Class LookUpEditSettingsBase
        Inherits PopupBaseEditSettings
        Public Shared ReadOnly ItemsSourceProperty As DependencyProperty = Registra("ItemsSource", GetType(Object), GetType(LookUpEditSettingsBase))
        Public Property ItemsSource As Object
            Get
                Return GetValue(ItemsSourceProperty)
            End Get
            Set(value As Object)
                SetValue(ItemsSourceProperty, value)
            End Set
        End Property
        Public Property DisplayMember As String
        Public Property ValueMember As String
        Public Property AutoComplete As Boolean
        Public Property ImmediatePopup As Boolean
        Public Property AllowNullInput As Boolean
        Public Property FilterCondition As FilterCondition?
    End Class

    Public Class ComboBoxEditSettings
        Inherits LookUpEditSettingsBase
        Public Property StyleSettings As Object
    End Class

    Public Class DateEditSettings
        Inherits PopupBaseEditSettings
        Public Property FirstDayOfWeek As DayOfWeek
        Public Property ShowClearButton As Boolean = True
        Public Property ShowToday As Boolean = True
        Public Property EditMask As String
    End Class

    Public Class SpinEditSettings
        Inherits ButtonEditSettings
        Public Property IsFloatValue As Boolean
        Public Property MinValue As Decimal?
        Public Property MaxValue As Decimal?
    End Class

    Public Class CheckEditSettings
        Inherits BaseEditSettings
    End Class
End Namespace
