' Stand-in for tsWPF (the maker's WPF framework): the host a screen sits in (tsUserControl.ContenedorAplicacion), with
' the toolbar items screens switch (btGuardar, btNuevo, cbAcciones/beAcciones, cbPlantillaAImprimir/bePlantilla, ...).
' The items are DevExpress bar items; a plain WPF strip of buttons drives them, since the stand-in bars draw nothing.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Data
Imports DevExpress.Xpf.Bars
Imports DevExpress.Xpf.Editors.Settings

Namespace tsWPF
    Public Class ucContenedorAplicacion
        Inherits UserControl

        Public ReadOnly Property Aplicacion As tsUserControl
        Public ReadOnly Property btGuardar As New BarButtonItem With {.Content = "Guardar"}
        Public ReadOnly Property btGuardarYBuscar As New BarButtonItem With {.Content = "Guardar y buscar"}
        Public ReadOnly Property btNuevo As New BarButtonItem With {.Content = "Nuevo"}
        Public ReadOnly Property btEliminar As New BarButtonItem With {.Content = "Eliminar"}
        Public ReadOnly Property btRefrescar As New BarButtonItem With {.Content = "Refrescar"}
        Public ReadOnly Property btSeleccionar As New BarCheckItem With {.Content = "Seleccionar"}
        Public ReadOnly Property siEstado As New BarItem
        Public ReadOnly Property cbAcciones As New ComboBoxEditSettings With {.DisplayMember = "Descripcion", .ValueMember = "idAccion"}
        Public ReadOnly Property beAcciones As New BarEditItem With {.Content = "Acciones"}
        Public ReadOnly Property btEjecutarAccion As New BarButtonItem With {.Content = "Ejecutar"}
        Public ReadOnly Property cbPlantillaAImprimir As New ComboBoxEditSettings With {.DisplayMember = "Descripcion", .ValueMember = "idPlantilla"}
        Public ReadOnly Property bePlantilla As New BarEditItem With {.Content = "Plantilla"}
        Public ReadOnly Property btImprimir As New BarButtonItem With {.Content = "Imprimir"}

        Public Sub New(Aplicacion As tsUserControl)
            Me.Aplicacion = Aplicacion
            beAcciones.EditSettings = cbAcciones
            bePlantilla.EditSettings = cbPlantillaAImprimir
            AddHandler btGuardar.ItemClick, Sub(s, e) Aplicacion.Guardar(s, e)
            AddHandler btGuardarYBuscar.ItemClick, Sub(s, e) GuardarYBuscar(s, e)
            AddHandler btNuevo.ItemClick, Sub(s, e) Aplicacion.Nuevo()
            AddHandler btEliminar.ItemClick, Sub(s, e) Aplicacion.Elimina(s, e)
            AddHandler btRefrescar.ItemClick, Sub(s, e) Aplicacion.RefrescaUC(False)
            AddHandler btEjecutarAccion.ItemClick, Sub(s, e) If beAcciones.EditValue IsNot Nothing Then Aplicacion.LanzaAccion(s, e, CInt(beAcciones.EditValue))
            AddHandler btImprimir.ItemClick, Sub(s, e) If bePlantilla.EditValue IsNot Nothing Then Aplicacion.LanzaImpresion(s, e, CInt(bePlantilla.EditValue))
            ComponentModel.DependencyPropertyDescriptor.FromProperty(BarCheckItem.IsCheckedProperty, GetType(BarCheckItem)).AddValueChanged(btSeleccionar, Sub(s, e) Selecciona())

            Dim barra As New WrapPanel
            For Each b In {btGuardar, btGuardarYBuscar, btNuevo, btEliminar, btRefrescar}
                barra.Children.Add(Boton(b))
            Next
            barra.Children.Add(Lista(cbAcciones, beAcciones))
            barra.Children.Add(Boton(btEjecutarAccion))
            barra.Children.Add(Lista(cbPlantillaAImprimir, bePlantilla))
            barra.Children.Add(Boton(btImprimir))
            Dim estado As New TextBlock With {.Margin = New Thickness(8, 0, 0, 0), .VerticalAlignment = VerticalAlignment.Center}
            estado.SetBinding(TextBlock.TextProperty, New Binding("Content") With {.Source = siEstado})
            barra.Children.Add(estado)
            Dim dp As New DockPanel
            DockPanel.SetDock(barra, Dock.Top)
            dp.Children.Add(barra)
            dp.Children.Add(Aplicacion)
            Content = dp
        End Sub

        Friend Sub MuestraEstado(e As Comun.EstadosAplicacion)
            ' The names of one state share its value: Nuevo and Consulta are shown by these names.
            siEstado.Content = If(e = Comun.EstadosAplicacion.Nuevo, "Nuevo", If(e = Comun.EstadosAplicacion.Consulta, "Consulta", e.ToString))
        End Sub

        Private Sub GuardarYBuscar(s As Object, e As ItemClickEventArgs)
            If Aplicacion.Guardar(s, e) Then Return
            If Aplicacion.Tipo_ucControlBusqueda Is Nothing OrElse Aplicacion.GrupoDocumentos Is Nothing Then Return
            Dim uc = TryCast(Activator.CreateInstance(Aplicacion.Tipo_ucControlBusqueda), tsUserControl)
            If uc IsNot Nothing Then uc.AbreAplicacionEnPestaña(Aplicacion.GrupoDocumentos, Nothing, Nothing, Nothing)
        End Sub

        ' Selection mode: the grid of GridSeleccion lets the user pick several rows.
        Private Sub Selecciona()
            Dim g = Aplicacion.GridSeleccion
            If g IsNot Nothing Then g.SelectionMode = If(btSeleccionar.IsChecked = True, DevExpress.Xpf.Grid.MultiSelectMode.Row, DevExpress.Xpf.Grid.MultiSelectMode.None)
        End Sub

        Private Shared Function Boton(b As BarItem) As Button
            Dim bt As New Button With {.Content = b.Content, .Margin = New Thickness(2), .Padding = New Thickness(6, 1, 6, 1)}
            bt.SetBinding(IsEnabledProperty, New Binding("IsEnabled") With {.Source = b})
            bt.SetBinding(VisibilityProperty, New Binding("IsVisible") With {.Source = b, .Converter = New BooleanToVisibilityConverter})
            AddHandler bt.Click, Sub() b.PerformClick()
            Return bt
        End Function

        Private Shared Function Lista(ajustes As ComboBoxEditSettings, item As BarEditItem) As ComboBox
            Dim cb As New ComboBox With {.MinWidth = 160, .Margin = New Thickness(2), .DisplayMemberPath = ajustes.DisplayMember, .SelectedValuePath = ajustes.ValueMember}
            cb.SetBinding(ItemsControl.ItemsSourceProperty, New Binding("ItemsSource") With {.Source = ajustes})
            cb.SetBinding(Primitives.Selector.SelectedValueProperty, New Binding("EditValue") With {.Source = item, .Mode = BindingMode.TwoWay})
            cb.SetBinding(IsEnabledProperty, New Binding("IsEnabled") With {.Source = item})
            Return cb
        End Function
    End Class
End Namespace
