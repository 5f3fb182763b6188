' Shows a searchable grid of supplier invoices inside the host application container, filtered by
' free text and an inclusive invoice date range. Loading always goes through ObtienefacturasAsync,
' which reads the search and date editors, runs ObtieneFacturasRecibidas against the context
' created by ObtieneBD, and binds the result to both the grid and the control's DataContext. Link
' cells and the new button open detail screens for an invoice or its supplier. The action menu
' exports the selected rows by briefly swapping the grid's source for the selection and restoring
' it afterwards.
Imports System.ComponentModel
Imports System.Windows
Imports DevExpress.Docs
Imports DevExpress.Utils.MVVM
Imports DevExpress.Xpf.Core
Imports DevExpress.Xpf.DocumentViewer
Imports DevExpress.Xpf.Grid
Imports DevExpress.Xpf.Utils
Imports System.Data.Objects
Imports bdGestionSeltefen
Imports bd = bdGestionSeltefen
Imports bdg = bdGestionSeltefen.Utilidades
Imports tsWPF

Public Class ucFacturasRecibidas: Inherits tsWPF.tsUserControl

    ''' <summary>
    ''' Entity context set only by ObtieneBD; the permission lookup and every search read it, so it
    ''' must be assigned before they run.
    ''' </summary>
    Private bd As bd.gestionseltefenEntities

    Public Sub New()
        InitializeComponent()
    End Sub

    Public Overrides Sub Cargado()

        ' Hides the save button and status, since this screen only lists and navigates.
        Me.ContenedorAplicacion.btGuardar.IsVisible = False
        Me.ContenedorAplicacion.siEstado.IsVisible = False
        Dim rightNow As Date = Date.Today
        Me.teFechaFin.EditValue = rightNow
        ' Default range runs from January 1 of the current year up to today, so the first load
        ' shows year-to-date invoices.
        Me.teFechaInicio.EditValue = New Date(rightNow.Year, 1, 1)
        Me.GridSeleccion = gc
        Me.HabilitarRefresco = True

    End Sub

    Public Overrides Function EstableceDCPrincipal(Optional Background As Boolean = False, Optional FuerzaNuevo As Boolean = False, Optional Refrescar As Boolean = False) As Comun.EstadosAplicacion

        ' A plain call only reports the list-navigation state; a query runs only when a background
        ' load or a refresh is requested, and FuerzaNuevo is not consulted.
        If Background Or Refrescar Then

            ' ObtienefacturasAsync is an Async Sub, so this returns before the data is bound.
            ObtienefacturasAsync(bd, Background)

        End If

        Return Comun.EstadosAplicacion.Navegandolista

    End Function
    Public Overrides Sub EstableceDataContextSecundarios(Optional ByVal Background As Boolean = False)

        'para acciones
        Dim codigos As New List(Of tsWPF.Accion)
        codigos.Add(New Accion With {.idAccion = 1, .Descripcion = "GENERA EXCEL DE FACTURAS SELECCIONADAS"})
        codigos.Add(New Accion With {.idAccion = 2, .Descripcion = "ENVIA EXCEL DE FRAS. SELECCIONADAS A ASESORIA"})

        Me.ContenedorAplicacion.cbAcciones.ItemsSource = codigos
        ' Preselects the first action, the Excel export with id 1.
        Me.ContenedorAplicacion.beAcciones.EditValue = codigos.First().idAccion

    End Sub
    Public Overrides Sub EstableceTitulo()

        'muestra el tipo de facturas de cada pestaña 
        Me.docpanel.Caption = "Facturas de Proveedores"

    End Sub

    Public Overrides ReadOnly Property idRegistroAplicacionActual As String
        Get
            Return "FacturasRecibidas"
        End Get
    End Property

    Public Overrides ReadOnly Property NombreTablaBase As String
        Get
            Return "facturasrecibidas"
        End Get
    End Property

    Public Overrides ReadOnly Property DescripcionRegistro As String
        Get
            Return "Facturas de Proveedores"
        End Get
    End Property

    Public Overrides Function ObtieneBD() As Object
        bd = gestionseltefenEntities.NuevoContexto
        Return bd
    End Function

    Public Overrides Function ObtienePermisos() As tsWPF.Permisos

        ' Permissions come from the "AP.ADMINISTRATIVOS" entry for the current user, and deleting
        ' is switched off whatever that entry allows.
        Dim p = bdg.ObtienePermisos(bd, "AP.ADMINISTRATIVOS", bdg.dsc.idUsuario)
        p.Eliminar = False
        Return p

    End Function

    Private Sub Nuevo() Handles Me.BotonNuevoPulsado

        AbrirAp(New ucFacturaRecibida(), OtrosParametros)

    End Sub

    Private Sub ap_Enlazar(Celda As EditGridCellData, Defecto As Boolean) Handles Me.Enlazar

        ' The row under the clicked link cell; the column decides which screen opens with its key.
        Dim dato = CType(gc.CurrentItem, bdGestionSeltefen.facturasrecibidas)

        ' FieldName is lowered so the match ignores case; the supplier column is bound through the
        ' entidades navigation property.
        Select Case Celda.Column.FieldName.ToLower
            Case "idfactura"
                Dim idFactura As Integer = dato.idFactura
                AbrirAp(New ucFacturaRecibida(idFactura), OtrosParametros)

            Case "entidades.razonsocial"
                Dim idProveedor As Integer = dato.idProveedor
                AbrirAp(New ucEntidad(idProveedor), OtrosParametros)

        End Select


    End Sub
    Private Sub ap_AntesGuardar(ByVal sender As Object, ByVal e As DevExpress.Xpf.Bars.ItemClickEventArgs, ByRef Cancelar As Boolean, ByRef MensajesError As Hashtable, OpcionGuardado As Integer) Handles Me.AntesGuardar

    End Sub

    ''' <summary>
    ''' Field lists handed to the search-expression builder, keeping numeric fields apart from text
    ''' fields.
    ''' </summary>
    Private _CamposBusquedaNumericos() As String = {"idFactura"}
    Private _CamposBusquedaAlfabeticos() As String = {"entidades.RazonSocial", "entidades.CIF", "NumeroFactura"}

    Public Function ObtieneFacturasRecibidas(ByRef DataContext As Object, TextoBusqueda As String, FechaInicio As DateTime?, FechaFin As DateTime?) As List(Of facturasrecibidas)

        Dim facturasits As IQueryable(Of facturasrecibidas)
        Dim retorno As New List(Of facturasrecibidas)

        Dim i As Integer = 0
        Dim reintentar As Boolean
        ' A failed query is retried. After the fourth failure the error is passed on to the caller.
        Do
            Try
                ' Cleared at the start of each attempt so a success ends the loop.
                reintentar = False
                If TextoBusqueda <> "" Then
                    ' One-element parameter array passed to the dynamic Where alongside the
                    ' generated expression string.
                    Dim Condiciones(0) As Object
                    ' The tsWPF helper builds the filter string from the typed text and both field
                    ' lists, joining conditions with "and".
                    Dim where As String = tsWPF.Utilidades.Varias.GeneraExpresionBusqueda(TextoBusqueda, _CamposBusquedaNumericos, _CamposBusquedaAlfabeticos, Nothing, Nothing, "and")
                    facturasits = System.Linq.Dynamic.DynamicQueryable.Where(Of facturasrecibidas)(Me.bd.facturasrecibidas.Include("entidades"), where, Condiciones)

                Else
                    facturasits = From x In Me.bd.facturasrecibidas.Include("entidades")
                                  Order By x.FechaFactura Descending

                End If

                ' Each date bound is optional and inclusive, applied on top of either query
                ' branch.
                If FechaInicio.HasValue Then
                    facturasits = From x In facturasits Where x.FechaFactura >= FechaInicio.Value
                End If

                If FechaFin.HasValue Then
                    facturasits = From x In facturasits Where x.FechaFactura <= FechaFin.Value
                End If

                ' ToList executes the query, so database errors surface here and reach the retry
                ' handler; results are sorted by invoice number.
                retorno = (From x In facturasits Order By x.NumeroFactura).ToList()


            Catch ex As Exception
                i += 1
                ' Failures 1 to 3 retry at once with no delay; the fourth is rethrown, so at most
                ' four attempts are made.
                If i > 3 Then
                    Throw
                Else
                    reintentar = True
                End If

            End Try

        Loop While reintentar

        Return retorno

    End Function


    Private Sub BtBuscar_Click(sender As Object, e As RoutedEventArgs)

        ObtienefacturasAsync(bd, False)

    End Sub


    Public Async Sub ObtienefacturasAsync(bd As bd.gestionseltefenEntities, Background As Boolean)

        Try

            Dim retorno As New List(Of bd.facturasrecibidas)
            ' An empty edit value becomes an empty string, which makes the search skip the text
            ' filter.
            Dim TextoBusqueda = tsl5.Extensiones.ObjetExtensions.ObjetoNothingAVacio(Me.teBusqueda.EditValue)
            Dim FechaInicio = CType(Me.teFechaInicio.EditValue, DateTime?)
            Dim FechaFin = CType(Me.teFechaFin.EditValue, DateTime?)

            ' Background mode runs the query on the thread pool with the container disabled;
            ' otherwise it runs on the UI thread behind a splash screen.
            If Background Then
                Me.ContenedorAplicacion.IsEnabled = False
                ' Editor values were read beforehand because WPF controls may only be touched on
                ' the UI thread.
                Await Task.Run(Sub() retorno = ObtieneFacturasRecibidas(bd, TextoBusqueda, FechaInicio, FechaFin))
            Else
                If Not DXSplashScreen.IsActive Then DXSplashScreen.Show(Of SplashScreenJalberen)(WindowStartupLocation.CenterScreen, Nothing, SplashScreenClosingMode.Default)
                DXSplashScreen.SetState("Buscando Facturas Recibidas ...")
                retorno = ObtieneFacturasRecibidas(bd, TextoBusqueda, FechaInicio, FechaFin)
            End If

            ' After the Await execution is back on the UI thread, so the grid can be assigned
            ' directly.
            Me.gc.ItemsSource = retorno
            Me.DataContext = retorno

        Catch ex As Exception
            ' The splash is closed first so it cannot sit over the error message.
            If DXSplashScreen.IsActive Then DXSplashScreen.Close()
            DXMessageBox.Show(ex.Message, "Error")

        Finally
            ' Runs on every path, re-enabling the container that background mode disabled.
            Me.ContenedorAplicacion.IsEnabled = True
            If DXSplashScreen.IsActive Then DXSplashScreen.Close()

        End Try

    End Sub

    Private Sub ucFacturasRecibidas_EjecutarAccion(sender As Object, e As DevExpress.Xpf.Bars.ItemClickEventArgs, idAccion As Integer) Handles Me.EjecutarAccion

        Try

            ' Full result list kept so the grid can be restored after exporting.
            Dim dcOriginal = CType(gc.ItemsSource, List(Of bd.facturasrecibidas))
            Dim FacturasSeleccionadas = gc.ElementosSeleccionados.Cast(Of facturasrecibidas).ToList()
            ' With nothing selected the handler stops here; the outer Finally still closes any
            ' splash.
            If FacturasSeleccionadas.Count = 0 Then
                DXMessageBox.Show("Antes debe seleccionar alguna factura recibida", "Atención")
                Exit Sub
            End If


            Select Case idAccion

                Case 1

                    Try

                        Dim saveFileDialog As New Microsoft.Win32.SaveFileDialog()
                        saveFileDialog.FileName = System.IO.Path.GetDirectoryName("Exportacion") & "FacturasRecibidas.xlsx".Trim
                        saveFileDialog.Filter = "Fichero Excel (*.xls, *.xlsx, *.csv)|*.xls;*.xlsx;*.csv"
                        saveFileDialog.DefaultExt = ".xlsx"
                        If saveFileDialog.ShowDialog().GetValueOrDefault() = True Then

                            ' The grid view exports whatever the grid shows, so the source is
                            ' narrowed to the selected rows for the export.
                            gc.ItemsSource = FacturasSeleccionadas

                            ' The chosen file extension selects the export format.
                            Select Case System.IO.Path.GetExtension(saveFileDialog.FileName).ToLower
                                Case ".xls"
                                    tv.ExportToXls(saveFileDialog.FileName)
                                Case ".xlsx"
                                    tv.ExportToXlsx(saveFileDialog.FileName)
                                Case ".csv"
                                    tv.ExportToCsv(saveFileDialog.FileName)
                            End Select

                            ' Opens the exported file with the application the shell associates
                            ' with its extension.
                            Process.Start(saveFileDialog.FileName)

                        End If

                    Catch ex As Exception
                        ' Rethrown so the outer handler reports it, after the Finally below
                        ' restores the grid.
                        Throw New Exception(ex.Message, ex)
                    Finally
                        ' Restores the full list whether the export succeeded, was cancelled or
                        ' failed.
                        gc.ItemsSource = dcOriginal
                    End Try

            End Select


        Catch ex As Exception
            ' Errors go to ErrorNoControladoAp before the user sees the message.
            ErrorNoControladoAp(Me, ex)
            If DXSplashScreen.IsActive Then DXSplashScreen.Close()
            DXMessageBox.Show("Error " & ex.Message, "Error")

        Finally

            If DXSplashScreen.IsActive Then DXSplashScreen.Close()

        End Try

    End Sub

End Class
