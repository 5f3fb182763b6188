' Stand-in for tsWPF (the maker's WPF framework): the layout item and editors of the framework, its attached
' properties (tsControl, tsDocking, tsFocusHelper), the editors' search command (aControl), UCIconFont, InvertirBooleano and Utiles.IDs, as the XAML sets them.
Imports System.Globalization
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Data
Imports System.Windows.Markup
Imports DevExpress.Xpf.Editors

Namespace tsWPF
    ' A layout item that knows the field its editor edits (PropiedadesTS.NombreCampo): tsControl.Propiedad on the
    ' editor, else the path of the editor's EditValue binding.
    Public Class tsLayoutItem
        Inherits DevExpress.Xpf.LayoutControl.LayoutItem
        Private ReadOnly _p As New PropiedadesTS
        Public Property Text As String
        Public ReadOnly Property PropiedadesTS As PropiedadesTS
            Get
                Dim c = TryCast(Content, DependencyObject)
                If c IsNot Nothing Then
                    Dim n = tsControl.GetPropiedad(c)
                    If String.IsNullOrEmpty(n) AndAlso TypeOf c Is BaseEdit Then
                        Dim b = BindingOperations.GetBinding(c, BaseEdit.EditValueProperty)
                        If b IsNot Nothing AndAlso b.Path IsNot Nothing Then n = b.Path.Path
                    End If
                    _p.NombreCampo = If(n, "")
                End If
                Return _p
            End Get
        End Property
    End Class

    Public Class tsLayoutGroup
        Inherits DevExpress.Xpf.LayoutControl.LayoutGroup
        Public Property Caption As String
    End Class

    Public Class tsWrapPanel
        Inherits WrapPanel
    End Class

    ' Editors bound through tsEnlaceCampo (the value) and tsPropertyPath (the field's name).
    Friend Module Enlace
        Friend Function Registra(owner As Type) As DependencyProperty
            Return DependencyProperty.Register("tsEnlaceCampo", GetType(Object), owner,
                New FrameworkPropertyMetadata(Nothing, FrameworkPropertyMetadataOptions.BindsTwoWayByDefault, Sub(d, e) CType(d, BaseEdit).EditValue = e.NewValue))
        End Function
        Friend Sub Sigue(be As BaseEdit, dp As DependencyProperty)
            AddHandler be.EditValueChanged, Sub(s, e) If Not Equals(be.GetValue(dp), be.EditValue) Then be.SetCurrentValue(dp, be.EditValue)
        End Sub
    End Module

    Public Class tsCurrencyEdit
        Inherits TextEdit
        Public Shared ReadOnly tsEnlaceCampoProperty As DependencyProperty = Registra(GetType(tsCurrencyEdit))
        Public Property tsPropertyPath As String
        Public Property tsEnlaceCampo As Object
            Get
                Return GetValue(tsEnlaceCampoProperty)
            End Get
            Set(value As Object)
                SetValue(tsEnlaceCampoProperty, value)
            End Set
        End Property
        Public Sub New()
            DisplayFormatString = "c2"
            Sigue(Me, tsEnlaceCampoProperty)
        End Sub
    End Class

    Public Class tsDateEdit
        Inherits DateEdit
        Public Shared ReadOnly tsEnlaceCampoProperty As DependencyProperty = Registra(GetType(tsDateEdit))
        Public Property tsPropertyPath As String
        Public Property tsEnlaceCampo As Object
            Get
                Return GetValue(tsEnlaceCampoProperty)
            End Get
            Set(value As Object)
                SetValue(tsEnlaceCampoProperty, value)
            End Set
        End Property
        Public Sub New()
            Sigue(Me, tsEnlaceCampoProperty)
        End Sub
    End Class

    Public Class tsSpin
        Inherits SpinEdit
        Public Shared ReadOnly tsEnlaceCampoProperty As DependencyProperty = Registra(GetType(tsSpin))
        Public Property tsPropertyPath As String
        Public Property tsEnlaceCampo As Object
            Get
                Return GetValue(tsEnlaceCampoProperty)
            End Get
            Set(value As Object)
                SetValue(tsEnlaceCampoProperty, value)
            End Set
        End Property
        Public Sub New()
            Sigue(Me, tsEnlaceCampoProperty)
        End Sub
    End Class

    ' Attached settings the framework reads from controls.
    Public Class tsControl
        Public Shared ReadOnly PropiedadProperty As DependencyProperty = DependencyProperty.RegisterAttached("Propiedad", GetType(String), GetType(tsControl), New PropertyMetadata(Nothing, AddressOf PropiedadCambiada))
        Public Shared ReadOnly DescipcionProperty As DependencyProperty = DependencyProperty.RegisterAttached("Descipcion", GetType(String), GetType(tsControl))
        Public Shared ReadOnly EstadosDeAplicacionProperty As DependencyProperty = DependencyProperty.RegisterAttached("EstadosDeAplicacion", GetType(String), GetType(tsControl))
        Public Shared ReadOnly tsClaxonProperty As DependencyProperty = DependencyProperty.RegisterAttached("tsClaxon", GetType(Boolean), GetType(tsControl))
        Public Shared ReadOnly DesenlazarProperty As DependencyProperty = DependencyProperty.RegisterAttached("Desenlazar", GetType(Boolean), GetType(tsControl))
        Public Shared ReadOnly AutomationPropertyValueProperty As DependencyProperty = DependencyProperty.RegisterAttached("AutomationPropertyValue", GetType(String), GetType(tsControl))
        Public Shared ReadOnly NoTocarFechaProperty As DependencyProperty = DependencyProperty.RegisterAttached("NoTocarFecha", GetType(Boolean), GetType(tsControl))
        Public Shared ReadOnly tsFiltroBusquedaProperty As DependencyProperty = DependencyProperty.RegisterAttached("tsFiltroBusqueda", GetType(String), GetType(tsControl))
        Public Shared ReadOnly tsPrimeraColumnaProperty As DependencyProperty = DependencyProperty.RegisterAttached("tsPrimeraColumna", GetType(Boolean), GetType(tsControl))
        ' An editor with Propiedad (and no Desenlazar) edits that field of its DataContext: its EditValue is bound to
        ' the property of that name, matched without regard to case; a change the user makes raises CampoActualizado.
        Private Shared Sub PropiedadCambiada(d As DependencyObject, e As DependencyPropertyChangedEventArgs)
            Dim ed = TryCast(d, BaseEdit)
            If ed Is Nothing Then Return
            RemoveHandler ed.DataContextChanged, AddressOf Enlaza
            AddHandler ed.DataContextChanged, AddressOf Enlaza
            Enlaza(ed, Nothing)
        End Sub
        Private Shared Sub Enlaza(sender As Object, e As DependencyPropertyChangedEventArgs)
            Dim ed As BaseEdit = sender
            Dim nombre = GetPropiedad(ed)
            If GetDesenlazar(ed) OrElse ed.DataContext Is Nothing OrElse String.IsNullOrEmpty(nombre) Then Return
            Dim props = ed.DataContext.GetType.GetProperties
            Dim pi = If(props.FirstOrDefault(Function(x) x.Name = nombre), props.FirstOrDefault(Function(x) String.Equals(x.Name, nombre, StringComparison.OrdinalIgnoreCase)))
            If pi IsNot Nothing Then BindingOperations.SetBinding(ed, BaseEdit.EditValueProperty, New Binding(pi.Name) With {.Mode = If(pi.CanWrite, BindingMode.TwoWay, BindingMode.OneWay), .NotifyOnSourceUpdated = True})
        End Sub
        Public Shared Function GetPropiedad(o As DependencyObject) As String
            Return o.GetValue(PropiedadProperty)
        End Function
        Public Shared Sub SetPropiedad(o As DependencyObject, v As String)
            o.SetValue(PropiedadProperty, v)
        End Sub
        Public Shared Function GetDescipcion(o As DependencyObject) As String
            Return o.GetValue(DescipcionProperty)
        End Function
        Public Shared Sub SetDescipcion(o As DependencyObject, v As String)
            o.SetValue(DescipcionProperty, v)
        End Sub
        Public Shared Function GetEstadosDeAplicacion(o As DependencyObject) As String
            Return o.GetValue(EstadosDeAplicacionProperty)
        End Function
        Public Shared Sub SetEstadosDeAplicacion(o As DependencyObject, v As String)
            o.SetValue(EstadosDeAplicacionProperty, v)
        End Sub
        Public Shared Function GettsClaxon(o As DependencyObject) As Boolean
            Return o.GetValue(tsClaxonProperty)
        End Function
        Public Shared Sub SettsClaxon(o As DependencyObject, v As Boolean)
            o.SetValue(tsClaxonProperty, v)
        End Sub
        Public Shared Function GetDesenlazar(o As DependencyObject) As Boolean
            Return o.GetValue(DesenlazarProperty)
        End Function
        Public Shared Sub SetDesenlazar(o As DependencyObject, v As Boolean)
            o.SetValue(DesenlazarProperty, v)
        End Sub
        Public Shared Function GetAutomationPropertyValue(o As DependencyObject) As String
            Return o.GetValue(AutomationPropertyValueProperty)
        End Function
        Public Shared Sub SetAutomationPropertyValue(o As DependencyObject, v As String)
            o.SetValue(AutomationPropertyValueProperty, v)
        End Sub
        Public Shared Function GetNoTocarFecha(o As DependencyObject) As Boolean
            Return o.GetValue(NoTocarFechaProperty)
        End Function
        Public Shared Sub SetNoTocarFecha(o As DependencyObject, v As Boolean)
            o.SetValue(NoTocarFechaProperty, v)
        End Sub
        Public Shared Function GettsFiltroBusqueda(o As DependencyObject) As String
            Return o.GetValue(tsFiltroBusquedaProperty)
        End Function
        Public Shared Sub SettsFiltroBusqueda(o As DependencyObject, v As String)
            o.SetValue(tsFiltroBusquedaProperty, v)
        End Sub
        Public Shared Function GettsPrimeraColumna(o As DependencyObject) As Boolean
            Return o.GetValue(tsPrimeraColumnaProperty)
        End Function
        Public Shared Sub SettsPrimeraColumna(o As DependencyObject, v As Boolean)
            o.SetValue(tsPrimeraColumnaProperty, v)
        End Sub
    End Class

    Public Class tsDocking
        Public Shared ReadOnly tsEsMaestraProperty As DependencyProperty = DependencyProperty.RegisterAttached("tsEsMaestra", GetType(Boolean), GetType(tsDocking))
        Public Shared ReadOnly tsIdDockingProperty As DependencyProperty = DependencyProperty.RegisterAttached("tsIdDocking", GetType(String), GetType(tsDocking))
        Public Shared Function GettsEsMaestra(o As DependencyObject) As Boolean
            Return o.GetValue(tsEsMaestraProperty)
        End Function
        Public Shared Sub SettsEsMaestra(o As DependencyObject, v As Boolean)
            o.SetValue(tsEsMaestraProperty, v)
        End Sub
        Public Shared Function GettsIdDocking(o As DependencyObject) As String
            Return o.GetValue(tsIdDockingProperty)
        End Function
        Public Shared Sub SettsIdDocking(o As DependencyObject, v As String)
            o.SetValue(tsIdDockingProperty, v)
        End Sub
    End Class

    ' aControl.comandoBuscar: the command of an editor's search button (a ButtonInfo's Command). Run on the editor, it
    ' is the editor's search key, F6, which the screens handle in the editor's PreviewKeyDown.
    Public Class aControl
        Public Shared ReadOnly Property comandoBuscar As New Input.RoutedUICommand("Buscar", "comandoBuscar", GetType(aControl))
        Shared Sub New()
            Input.CommandManager.RegisterClassCommandBinding(GetType(BaseEdit), New Input.CommandBinding(comandoBuscar, AddressOf Buscar))
        End Sub
        Private Shared Sub Buscar(sender As Object, e As Input.ExecutedRoutedEventArgs)
            Dim be = TryCast(sender, BaseEdit)
            Dim ps = If(be Is Nothing, Nothing, PresentationSource.FromVisual(be))
            If ps Is Nothing Then Return
            be.RaiseEvent(New Input.KeyEventArgs(Input.Keyboard.PrimaryDevice, ps, Environment.TickCount, Input.Key.F6) With {.RoutedEvent = Input.Keyboard.PreviewKeyDownEvent})
            e.Handled = True
        End Sub
    End Class

    ' EsPrimerControl: the control takes the keyboard focus once it is loaded.
    Public Class tsFocusHelper
        Public Shared ReadOnly EsPrimerControlProperty As DependencyProperty = DependencyProperty.RegisterAttached("EsPrimerControl", GetType(Boolean), GetType(tsFocusHelper),
            New PropertyMetadata(False, Sub(d, e)
                                            Dim fe = TryCast(d, FrameworkElement)
                                            If fe IsNot Nothing AndAlso CBool(e.NewValue) Then AddHandler fe.Loaded, Sub() fe.Focus()
                                        End Sub))
        Public Shared Function GetEsPrimerControl(o As DependencyObject) As Boolean
            Return o.GetValue(EsPrimerControlProperty)
        End Function
        Public Shared Sub SetEsPrimerControl(o As DependencyObject, v As Boolean)
            o.SetValue(EsPrimerControlProperty, v)
        End Sub
    End Class

    ' An icon drawn from a symbol font, named by NombreIcono.
    Public Class UCIconFont
        Inherits UserControl
        Public Property NombreIcono As String
        Public Property VerDirecta As Boolean
        Public Property EstablecerFocoEnControl As Boolean
    End Class

    ' {tsWPF:InvertirBooleano}: a converter that negates a Boolean both ways.
    Public Class InvertirBooleano
        Inherits MarkupExtension
        Implements IValueConverter
        Public Overrides Function ProvideValue(serviceProvider As IServiceProvider) As Object
            Return Me
        End Function
        Public Function Convert(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.Convert
            Return Not CBool(If(value, False))
        End Function
        Public Function ConvertBack(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.ConvertBack
            Return Not CBool(If(value, False))
        End Function
    End Class
End Namespace

Namespace tsWPF.Utiles
    ' Identifiers of grids and views, used from XAML through x:Static.
    Public Class IDs
        Public Const InicioCajas As String = "InicioCajas"
    End Class
End Namespace
