' Edits a supplier invoice (facturasrecibidas): it loads or creates the invoice through the entity
' context and fills the cash box, VAT rate and supplier lists. It also binds the detail lines and
' cash movements grids. Every query uses bd, which only ObtieneBD assigns; EstableceDCPrincipal
' sets DataContext, and the other handlers cast DataContext back to the invoice. Edits, updates
' and deletions in either grid, and changes to the IRPF percentage, call CalculaTotales.
' CalculaTotales groups lines into at most three VAT rates and recomputes bases, withholding,
' totals and the amount paid. Before saving, the invoice needs at least one line, and its
' movements, payment date and unused rate slots are normalised.
Imports System.Windows
Imports dx = DevExpress.Xpf
Imports tsWPF
Imports bdGestionSeltefen
Imports bdGestionSeltefen.Utilidades

Public Class ucFacturaRecibida
    Inherits tsUserControl

    ''' <summary>
    ''' Context created by ObtieneBD; all lookups, the supplier picker and the attachment deletion
    ''' go through it.
    ''' </summary>
    Dim bd As bdGestionSeltefen.gestionseltefenEntities
    ''' <summary>
    ''' Id of the invoice to load; Nothing means a new invoice. It is set by the constructor,
    ''' cleared when a new invoice is forced and refreshed after each save.
    ''' </summary>
    Friend _idFactura As Integer?
    ''' <summary>
    ''' VAT rates offered in cbIVA; its first item is the default rate for new detail rows.
    ''' </summary>
    Dim ivas As List(Of Double)

    Public Overrides Sub Cargado()
        Tipo_ucControlBusqueda = GetType(ucFacturasRecibidas)
    End Sub

    Public Overrides Sub EstableceDataContextSecundarios(Optional Background As Boolean = False)
        Try
            ' The cast throws if DataContext is not an invoice, and the Catch below rethrows it.
            Dim factura = DirectCast(DataContext, facturasrecibidas)

            ' This rebuilds the rate list ordered by ValorNumerico2 and adds the invoice's header rates
            ' and every rate used by the lines, so a stored rate is always among the choices.
            ivas = (From x In bd.enumeraciones Where x.gruposenumeraciones.Grupo = "PIVA" Order By x.ValorNumerico2 Select x.ValorNumerico1.Value).ToList
            If factura.PorcentajeIVA1.HasValue AndAlso Not ivas.Contains(factura.PorcentajeIVA1.Value) Then ivas.Add(factura.PorcentajeIVA1.Value)
            If factura.PorcentajeIVA2.HasValue AndAlso Not ivas.Contains(factura.PorcentajeIVA2.Value) Then ivas.Add(factura.PorcentajeIVA2.Value)
            If factura.PorcentajeIVA3.HasValue AndAlso Not ivas.Contains(factura.PorcentajeIVA3.Value) Then ivas.Add(factura.PorcentajeIVA3.Value)


            ' Contains skips duplicates. With a list of {21, 10, 4}, lines at 21 and 10 add
            ' nothing, while a line at 7 is appended after the ordered rates.
            For Each d In factura.detallesfacturasrecibidas
                If Not ivas.Contains(d.PorcentajeIVA) Then
                    ivas.Add(d.PorcentajeIVA)
                End If
            Next
            cbIVA.ItemsSource = ivas

            ' Templates of group GRUPLA.FACREC; the first is preselected only when at least one
            ' exists.
            Dim plantillas = Comun.ObtienePlantillas(bd, {"GRUPLA.FACREC"}, False)
            ContenedorAplicacion.cbPlantillaAImprimir.ItemsSource = plantillas

            If plantillas.Count > 0 Then
                ContenedorAplicacion.bePlantilla.EditValue = plantillas.First.idPlantilla
            End If

        Catch ex As Exception
            ' Wraps the error, keeping the message and the original as the inner exception.
            Throw New Exception(ex.Message, ex)
        End Try
    End Sub

    Public Overrides Function EstableceDCPrincipal(Optional Background As Boolean = False, Optional FuerzaNuevo As Boolean = False, Optional Refrescar As Boolean = False) As tsWPF.Comun.EstadosAplicacion
        Dim factura As facturasrecibidas
        Dim EstadoApAdministracion As tsWPF.Comun.EstadosAplicacion

        'cajas
        Dim cajas = bd.cajas.ToList
        cbCaja.ItemsSource = cajas
        ' Header rates are added below only for an existing invoice; detail line rates are added
        ' later by EstableceDataContextSecundarios.
        ivas = (From x In bd.enumeraciones Where x.gruposenumeraciones.Grupo = "PIVA" Order By x.ValorNumerico2 Select x.ValorNumerico1.Value).ToList

        ' FuerzaNuevo wins over a stored id and clears it, so a later refresh does not reload the
        ' previous invoice.
        If FuerzaNuevo OrElse Not _idFactura.HasValue Then
            factura = New facturasrecibidas
            factura.FechaFactura = Date.Today
            _idFactura = Nothing
            factura.FechaRegistro = Now()
            EstadoApAdministracion = tsWPF.Comun.EstadosAplicacion.Nuevo

            lgDatosProveedor.DataContext = factura.entidades
        Else
            ' First throws if no invoice with this id exists in the context.
            factura = bd.facturasrecibidas.First(Function(x) x.idFactura = _idFactura)
            EstadoApAdministracion = tsWPF.Comun.EstadosAplicacion.Normal
            lgDatosProveedor.DataContext = factura.entidades

            If factura.PorcentajeIVA1.HasValue AndAlso Not ivas.Contains(factura.PorcentajeIVA1.Value) Then ivas.Add(factura.PorcentajeIVA1.Value)
            If factura.PorcentajeIVA2.HasValue AndAlso Not ivas.Contains(factura.PorcentajeIVA2.Value) Then ivas.Add(factura.PorcentajeIVA2.Value)
            If factura.PorcentajeIVA3.HasValue AndAlso Not ivas.Contains(factura.PorcentajeIVA3.Value) Then ivas.Add(factura.PorcentajeIVA3.Value)
        End If

        cbIVA.ItemsSource = ivas

        ' The current supplier is included even when it is not flagged EsProveedor, so the combo
        ' can still show it.
        cbRazonSocial.ItemsSource = (From x In bd.entidades Where x.EsProveedor Or x.idEntidad = factura.idProveedor).ToList
        gcDetalle.ItemsSource = factura.detallesfacturasrecibidas
        gcRecibos.ItemsSource = factura.movimientoscaja

        DataContext = factura
        Return EstadoApAdministracion

    End Function

    Public Overrides Function ObtieneBD() As Object
        bd = gestionseltefenEntities.NuevoContexto(True, False, True, Nothing, True, Nothing)
        Return bd
    End Function

    Public Overrides ReadOnly Property NombreTablaBase() As String
        Get
            Return "facturasrecibidas"
        End Get
    End Property

    Public Overrides ReadOnly Property idRegistroAplicacionActual As String
        Get
            ' Every new invoice shares the same identifier; saved ones use idFactura, not the
            ' invoice number.
            If Estado = tsWPF.Comun.EstadosAplicacion.Nuevo Then
                Return "Factura Proveedor.Nuevo"
            Else
                Return "Factura Proveedor." & DirectCast(DataContext, facturasrecibidas).idFactura.ToString
            End If
        End Get
    End Property

    Public Overrides ReadOnly Property DescripcionRegistro As String
        Get
            Return "Factura Proveedor"
        End Get
    End Property

    Sub New(Optional idFactura As Integer? = Nothing)

        ' Llamada necesaria para diseñador.
        InitializeComponent()
        ' Agregue cualquier inicialización después de la llamada a InitializeComponent().
        Me._idFactura = idFactura
    End Sub

    Public Overrides Sub EstableceTitulo()
        If Estado = tsWPF.Comun.EstadosAplicacion.Normal Then
            Dim factura = DirectCast(DataContext, facturasrecibidas)


            ' The caption and tag use NumeroFactura, and the tag prefix differs from the one for
            ' new invoices.
            docpanel.Caption = "Factura de Proveedor " & factura.NumeroFactura
            docpanel.Tag = "Factura Recibida." & factura.NumeroFactura
        Else
            docpanel.Caption = "Factura de Proveedor Nueva"
            docpanel.Tag = "FacturaRecibida.Nuevo"
        End If
    End Sub

    Public Overrides Function ObtienePermisos() As tsWPF.Permisos
        Dim p = bdGestionSeltefen.Utilidades.ObtienePermisos(bd, "AP.ADMINISTRATIVOS", dsc.idUsuario)
        ' Deletion is turned off whatever the user's permissions under AP.ADMINISTRATIVOS allow.
        p.Eliminar = False
        Return p

    End Function


    Private Sub ap_ValidarControl(sender As Object, e As dx.Editors.ValidationEventArgs, ByRef ev As ErrorValidacion, ByRef ValorOriginalCambiado As Object) Handles Me.ValidarControl


        ' Late-bound access to the editor's parent; a Nothing result means the control has no
        ' field properties and nothing is validated.
        Dim c As PropiedadesTS = sender.parent.propiedadests

        Try
            If Not c Is Nothing Then
                ' Drops the previous error for this field before checking again; it uses the same
                ' key that the Catch below builds.
                ErroresValidacion.EliminaError("validando-" & c.NombreCampo)
                Dim rgAPrincipal As facturasrecibidas = DataContext

                Select Case c.NombreCampo.ToLower()
                    Case "idproveedor_nulable"
                        ' On a supplier change, the details panel switches at once to the chosen
                        ' entity. If no entity matches, First throws and the Catch marks the value
                        ' invalid.
                        Dim idProveedor = CInt(e.Value)
                        Dim r = (From x In bd.entidades Where x.idEntidad = idProveedor).First
                        lgDatosProveedor.DataContext = r
                    Case Else
                End Select
            End If

        Catch ex As Exception
            Dim claveError As String = "validando-"
            If Not c Is Nothing Then claveError &= c.NombreCampo
            ev = New ErrorValidacion(claveError, sender, ex.Message, ex, DevExpress.XtraEditors.DXErrorProvider.ErrorType.Critical)
            e.IsValid = False
        End Try

    End Sub

    Private Sub ap_DespuesGuardar(sender As Object, e As dx.Bars.ItemClickEventArgs, OpcionGuardado As Integer) Handles Me.DespuesGuardar
        ' Keeps the saved invoice's id, so a refresh reloads it, a new one included.
        _idFactura = CType(DataContext, facturasrecibidas).idFactura
    End Sub

    Private Sub ap_Enlazar(Celda As dx.Grid.EditGridCellData, Defecto As Boolean) Handles Me.Enlazar
    End Sub

    Private Sub ap_EstadoCambiado(EstadoAnterior As tsWPF.Comun.EstadosAplicacion, EstadoNuevo As tsWPF.Comun.EstadosAplicacion) Handles Me.EstadoCambiado
        Select Case EstadoNuevo
            Case tsWPF.Comun.EstadosAplicacion.Normal


        End Select
    End Sub

    Private Sub ap_AntesGuardar(sender As Object, e As dx.Bars.ItemClickEventArgs, ByRef Cancelar As Boolean, ByRef MensajesError As Hashtable, OpcionGuardado As Integer) Handles Me.AntesGuardar
        Dim factura = DirectCast(DataContext, facturasrecibidas)
        Dim ht As New Hashtable
        ' An invoice with no detail lines is not saved.
        If factura.detallesfacturasrecibidas.Count = 0 Then ht.Add("ALMACENAR-DETALLE_OBLIGATORIO", "Es obligatorio introducir al menos un artículo")

        If ht.Count > 0 Then
            MensajesError = ht
            Cancelar = True
        Else
            ' Each movement gets Tipo 2, and any movement without a user gets the current user.
            For Each movimiento In factura.movimientoscaja
                movimiento.Tipo = 2
                If Not movimiento.idUsuario.HasValue Then movimiento.idUsuario = dsc.idUsuario
            Next

            ' When nothing is pending, the payment date is the Fecha of the newest movement;
            ' otherwise it is cleared.
            If factura.ImportePendiente = 0 Then
                factura.FechaPago = (From Mv In factura.movimientoscaja Order By Mv.Fecha Descending).First.Fecha
            Else
                factura.FechaPago = Nothing
            End If

            ' Rate slots 2 and 3 with no quota or a zero quota lose their rate and base, so empty
            ' slots are stored as Nothing.
            If factura.CuotaIVA2 Is Nothing OrElse factura.CuotaIVA2 = 0 Then
                factura.PorcentajeIVA2 = Nothing
                factura.BaseImponible2 = Nothing
            End If
            If factura.CuotaIVA3 Is Nothing OrElse factura.CuotaIVA3 = 0 Then
                factura.PorcentajeIVA3 = Nothing
                factura.BaseImponible3 = Nothing
            End If
        End If


    End Sub

    Private Sub tvDetalle_CellValueChanged(sender As Object, e As dx.Grid.CellValueChangedEventArgs) Handles tvDetalle.CellValueChanged
        Dim d = DirectCast(e.Row, detallesfacturasrecibidas)


        Select Case e.Column.FieldName.ToLower
            ' Only a quantity or price change recomputes the line amount; invoice totals follow on
            ' RowUpdated.
            Case "cantidad", "precio"
                d.RefrescaImporte()
            Case Else
        End Select


    End Sub

    Private Sub BiBuscarProveedor_Click(sender As Object, e As RoutedEventArgs)

        ' The supplier picker opens only while saving is enabled, so a read-only invoice keeps its
        ' supplier.
        If ContenedorAplicacion.btGuardar.IsEnabled = True Then
            Dim dxwProveedor As New dxwEntidades(bd, False, True)
            If dxwProveedor.ShowDialog Then


                Dim fac = DirectCast(DataContext, facturasrecibidas)
                Dim prod As entidades = (From x In bd.entidades Where x.idEntidad = dxwProveedor.idEntidad).First
                fac.entidades = prod
                ' Sets both the navigation property and the id field, then shows the chosen
                ' supplier's details.
                fac.idProveedor_Nulable = prod.idEntidad
                lgDatosProveedor.DataContext = prod

            End If
        End If
    End Sub

    Private Sub ap_ImprimirPlantilla(sender As Object, e As dx.Bars.ItemClickEventArgs, idPlantilla As Integer) Handles Me.ImprimirPlantilla
        Imprimir(idPlantilla, False, 1)
    End Sub

    Private Sub Imprimir(idPlantilla As Integer, ImpresoraDefecto As Boolean, Copias As Integer)
        Dim tipo As String = (From p In bd.plantillas Where p.idPlantilla = idPlantilla).First.enumeraciones.Codigo
        Dim factura = DirectCast(DataContext, facturasrecibidas)
        Dim Datos As New List(Of facturasrecibidas) From {factura}


    End Sub


    Private Sub tvDetalle_RowUpdated(sender As Object, e As dx.Grid.RowEventArgs) Handles tvDetalle.RowUpdated
        CalculaTotales()

    End Sub


    Public Sub CalculaTotales()
        Dim factura = DirectCast(DataContext, facturasrecibidas)


        With factura
            ' This local array hides the ivas field; its three slots hold distinct line rates in
            ' the order first met.
            Dim ivas(2) As Double?

            For Each detalle In .detallesfacturasrecibidas
                Dim i As Integer = 0
                Do While True
                    ' Lines at 21, 10, 21 and 4 fill the slots as [21, 10, 4]; a line with a
                    ' fourth distinct rate reaches i = 3 and throws.
                    If i = 3 Then Throw New Exception("Demasiados tipos de iva en la misma factura.")

                    ' A line takes the first empty slot or the slot that already holds its rate.
                    If Not ivas(i).HasValue OrElse ivas(i).Value = detalle.PorcentajeIVA Then
                        ivas(i) = detalle.PorcentajeIVA

                        Exit Do
                    End If

                    i += 1
                Loop
            Next

            ' Slots left empty set the matching header rates to Nothing.
            .PorcentajeIVA1 = ivas(0)
            .PorcentajeIVA2 = ivas(1)
            .PorcentajeIVA3 = ivas(2)

            .BaseImponible2 = Nothing
            .BaseImponible3 = Nothing

            ' Each base sums Importe over the lines with that slot's rate; with no lines the sum
            ' is 0.
            .BaseImponible1 = (From x In .detallesfacturasrecibidas Where x.PorcentajeIVA = ivas(0)).Sum(Function(x) x.Importe)
            If ivas(1).HasValue Then .BaseImponible2 = (From x In .detallesfacturasrecibidas Where x.PorcentajeIVA = ivas(1)).Sum(Function(x) x.Importe)
            If ivas(2).HasValue Then .BaseImponible3 = (From x In .detallesfacturasrecibidas Where x.PorcentajeIVA = ivas(2)).Sum(Function(x) x.Importe)

            ' Replaces the value set just above and stores 0 rather than Nothing when there is no
            ' third rate; AntesGuardar clears it when CuotaIVA3 is empty or zero.
            .BaseImponible3 = If(Not ivas(2).HasValue, 0, (From x In .detallesfacturasrecibidas Where x.PorcentajeIVA = ivas(2)).Sum(Function(x) x.Importe))

            ' Example: a base of 250 at an IRPF of 7% gives an IRPF of 17.5, and midpoints round
            ' away from zero.
            .TotalBaseImponible = Math.Round(.detallesfacturasrecibidas.Sum(Function(x) x.Importe), 2)
            .IRPF = Math.Round((.TotalBaseImponible * .PorcentajeIRPF / 100), 2, MidpointRounding.AwayFromZero)

            ' Quotas are not computed here; missing quotas count as 0.
            .TotalIVA = If(.CuotaIVA1, 0) + If(.CuotaIVA2, 0) + If(.CuotaIVA3, 0)
            ' Example: a base of 1000 with 210 of VAT and 150 of IRPF gives a total of 1060.
            .TotalFactura = .TotalBaseImponible + .TotalIVA - .IRPF

            ' Amount paid is the sum of ImporteNegativo over the cash movements, rounded to 2
            ' decimals.
            .ImportePagado = Math.Round(.movimientoscaja.Sum(Function(x) x.ImporteNegativo), 2, MidpointRounding.AwayFromZero)

            .RefrescaExtensiones()
        End With


    End Sub

    Private Sub tvDetalle_ValidaFila(sender As Object, e As dx.Grid.GridRowValidationEventArgs) Handles tvDetalle.ValidateRow
        Try
            Dim ht As Hashtable

            ht = New Hashtable

            ' Clears this row's earlier errors, keyed by grid number and row handle, before adding
            ' new ones.
            ErroresValidacion.LimpiarErrores("TSGC-" & gcDetalle.PropiedadesTS.NumeroObjeto.ToString & ":" & e.RowHandle.ToString & ":")


            Dim detalle As detallesfacturasrecibidas = e.Row

            ' A zero quantity rejects the row through AgregaErroresTSGC.
            If detalle.Cantidad = 0 Then ht.Add("Cantidad0", "La Cantidad no puede ser 0")
            If ht.Count > 0 Then AgregaErroresTSGC(gcDetalle, ht, e)


        Catch ex As Exception
            ' Errors are reported to the user and not rethrown, so validation continues.
            FuncionesDinamicas.ErrorNoControladoAp(Me, ex)
            dx.Core.DXMessageBox.Show(ex.Message, "Error")
        End Try

    End Sub

    Private Sub gcDetalle_DespuesEliminar(gc As tsGridControl) Handles gcDetalle.DespuesEliminar
        ' Removing a line changes bases and totals, so they are recomputed.
        CalculaTotales()
    End Sub

    Private Sub tvRecibos_ValidaFila(sender As Object, e As dx.Grid.GridRowValidationEventArgs) Handles tvRecibos.ValidateRow
        Dim recibo = DirectCast(e.Row, movimientoscaja)

        ' A zero amount shows a message and blocks the row.
        If recibo.Importe = 0 Then
            dx.Core.DXMessageBox.Show("El Importe no puede ser 0", "Error")
            e.SetError("El Importe no puede ser 0")
            e.IsValid = False
        End If

    End Sub

    Private Sub gcRecibos_DespuesEliminar(gc As tsGridControl) Handles gcRecibos.DespuesEliminar
        ' Removing a movement changes the amount paid, so totals are recomputed.
        CalculaTotales()
    End Sub

    Private Sub tvRecibos_RowUpdated(sender As Object, e As dx.Grid.RowEventArgs) Handles tvRecibos.RowUpdated
        CalculaTotales()
    End Sub

    Private Sub tvRecibos_InitNewRow(sender As Object, e As dx.Grid.InitNewRowEventArgs) Handles tvRecibos.InitNewRow
        ' New movements are stamped with the current time in both date fields.
        gcRecibos.SetCellValue(e.RowHandle, "Fecha", Now)
        gcRecibos.SetCellValue(e.RowHandle, "FechaCreacion", Now)
    End Sub

    Private Sub ucFacturaRecibida_CampoActualizado(sender As Object, e As System.Windows.Data.DataTransferEventArgs) Handles Me.CampoActualizado
        Dim c As PropiedadesTS = sender.parent.propiedadests
        If Not c Is Nothing Then
            Dim fac As facturasrecibidas = DataContext

            Select Case c.NombreCampo.ToLower()
                ' Only an IRPF percentage change triggers recalculation from this handler.
                Case "porcentajeirpf"
                    CalculaTotales()
                Case Else
            End Select
        End If

    End Sub

    Private Sub tvDetalle_InitNewRow(sender As Object, e As dx.Grid.InitNewRowEventArgs) Handles tvDetalle.InitNewRow
        ' A new line defaults to the first rate in the ValorNumerico2 ordering.
        gcDetalle.SetCellValue(e.RowHandle, "PorcentajeIVA", ivas.First)
    End Sub

    Private Sub BeDocumentoAdjunto_DefaultButtonClick(sender As Object, e As RoutedEventArgs)
        Dim OFD As New Forms.OpenFileDialog

        If OFD.ShowDialog = Forms.DialogResult.OK Then
            Dim factura = DirectCast(DataContext, facturasrecibidas)

            ' An existing attachment entity is reused, and its name, bytes and type are
            ' overwritten.
            If factura.ficheros1 Is Nothing Then factura.ficheros1 = New ficheros

            factura.ficheros1.NombreFichero = IO.Path.GetFileName(OFD.FileName)
            factura.ficheros1.Fichero = IO.File.ReadAllBytes(OFD.FileName)
            ' The file type is the enumeration with code TIPFIC.FR; First throws if it is absent.
            factura.ficheros1.idTipo = (From x In bd.enumeraciones Where x.Codigo = "TIPFIC.FR").First.idEnumeracion
            ' Mirrors the file name in FicheroAdjuntoTMP, which the delete handler clears.
            factura.FicheroAdjuntoTMP = factura.ficheros1.NombreFichero
        End If
    End Sub

    Private Sub BiEliminar_Click(sender As Object, e As RoutedEventArgs)
        Dim factura = DirectCast(DataContext, facturasrecibidas)

        If factura.ficheros1 Is Nothing OrElse factura.ficheros1.Fichero Is Nothing Then
            dx.Core.DXMessageBox.Show("La factura actual no tiene ningún documento adjunto.", "Atención")
        Else
            ' DeleteObject marks the attachment for deletion on the next save of the context.
            bd.ficheros.DeleteObject(factura.ficheros1)
            factura.ficheros1 = Nothing
            factura.FicheroAdjuntoTMP = ""
        End If
    End Sub

    Private Sub BiVer_Click(sender As Object, e As RoutedEventArgs)
        Dim factura = DirectCast(DataContext, facturasrecibidas)

        If factura.ficheros1 Is Nothing OrElse factura.ficheros1.Fichero Is Nothing Then
            dx.Core.DXMessageBox.Show("La factura actual no tiene ningún documento adjunto.", "Atención")
        Else
            ' Writes the bytes under a random directory and opens the file with the system's
            ' default program for its type.
            Dim RutaTemporal = tsl5.Utilidades.ObtieneDirectorioAleatorio() & factura.ficheros1.NombreFichero
            IO.File.WriteAllBytes(RutaTemporal, factura.ficheros1.Fichero)
            Process.Start(RutaTemporal)
        End If
    End Sub
End Class
