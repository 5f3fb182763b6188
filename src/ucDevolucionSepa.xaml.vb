' Builds a screen that imports bank return files, checks each returned direct-debit receipt
' against the database, and marks the ticked ones as returned. Running action 1 lets the user pick
' several files. Each file is read first as a SEPA XML payment status report, and if that fails,
' as a fixed-width text file. Every rejected operation becomes a ReciboDevuelto row with a
' validation result and is shown in the grid. Saving through AntesGuardar updates the ticked
' receipts, stores the chosen files and stamps a generation counter. The context in bd and the
' paths kept from the last read are shared between reading and saving.
Imports DevExpress.Xpf.Editors
Imports tsWPF
Imports System.ComponentModel.DataAnnotations
Imports bdGestionSeltefen.Utilidades
Imports DevExpress.Xpf.Grid
Imports DevExpress.Xpf.Core
Imports System.Windows
Imports tsl5
Imports tsl5.Extensiones
Imports tsWPF.Comun
Public Class ucDevolucionSepa
    Inherits tsUserControl

    ''' <summary>
    ''' Set only by ObtieneBD; every lookup and save on this screen uses it, so ObtieneBD must run
    ''' before ObtienePermisos or any action.
    ''' </summary>
    Dim bd As bdGestionSeltefen.gestionseltefenEntities

    ''' <summary>
    ''' Paths chosen in the last read; AntesGuardar stores every one of them, whether or not any of
    ''' its rows were ticked.
    ''' </summary>
    Dim sNombreFichero As String()

    Public Overrides ReadOnly Property idRegistroAplicacionActual As String
        Get
            Return "Devolucion SEPA"

        End Get
    End Property
    Public Overrides ReadOnly Property DescripcionRegistro As String
        Get
            Return "DevolucionesSEPA"

        End Get
    End Property
    Public Overrides ReadOnly Property NombreTablaBase As String
        Get
            Return "recibos"
        End Get
    End Property
    ''' <summary>
    ''' Offers a single action, with id 1, and preselects it so the EjecutarAccion handler can be
    ''' started at once.
    ''' </summary>
    Public Overrides Sub EstableceDataContextSecundarios(Optional Background As Boolean = False)

        Dim ListaAcciones As New List(Of Accion)

        ListaAcciones.Add(New Accion With {.idAccion = 1, .Descripcion = "INCORPORAR FICHEROS DE DEVOLUCION"})
        ContenedorAplicacion.cbAcciones.ItemsSource = ListaAcciones
        ContenedorAplicacion.beAcciones.EditValue = ListaAcciones.First.idAccion

    End Sub

    Public Overrides Sub EstableceTitulo()
        docpanel.Caption = "Devolución SEPA"
    End Sub
    ''' <summary>
    ''' Save is shown but starts disabled; only a read that yields at least one row enables it.
    ''' </summary>
    Public Overrides Sub Cargado()
        ContenedorAplicacion.btGuardar.IsVisible = True
        ContenedorAplicacion.btGuardar.IsEnabled = False
    End Sub

    Public Overrides Function EstableceDCPrincipal(Optional Background As Boolean = False, Optional FuerzaNuevo As Boolean = False, Optional Refrescar As Boolean = False) As EstadosAplicacion
        Return Comun.EstadosAplicacion.ModoNormal
    End Function
    Public Overrides Function ObtieneBD() As Object
        bd = bdGestionSeltefen.gestionseltefenEntities.NuevoContexto(False, False, True, Nothing, True, Nothing)
        Return bd
    End Function
    ''' <summary>
    ''' Takes the permissions of the AP.CONTABILIDAD application for the current user, then always
    ''' removes delete and new rights.
    ''' </summary>
    Public Overrides Function ObtienePermisos() As Permisos
        Dim PermisosAp As Permisos
        PermisosAp = bdGestionSeltefen.Utilidades.ObtienePermisos(bd, "AP.CONTABILIDAD", dsc.idUsuario)
        PermisosAp.Eliminar = False
        PermisosAp.Nuevos = False
        Return PermisosAp
    End Function

    Public Sub New()

        ' Llamada necesaria para el diseñador.
        InitializeComponent()

        ' Añada cualquier inicialización después de la llamada a InitializeComponent().

    End Sub

    ''' <summary>
    ''' Opens the receipt or policy screen for the row under the cursor, depending on which column
    ''' was clicked; rows with no matched receipt open nothing.
    ''' </summary>
    Private Sub ap_Enlazar(Celda As EditGridCellData, Defecto As Boolean) Handles Me.Enlazar
        Dim Recibo As ReciboDevuelto
        Recibo = gc.CurrentItem
        Select Case Celda.Column.FieldName.ToLower
            Case "codigorecibo"
                If Recibo.Recibo IsNot Nothing Then
                    Dim idRecibo As Integer
                    idRecibo = Recibo.Recibo.idRecibo
                    Dim ap As New ucRecibo(Nothing, Nothing, Nothing)
                    ' The receipt screen is opened with the matched receipt's id.
                    AbrirAp(New ucRecibo(idRecibo, Nothing, Nothing), "")
                End If
            Case "numeropoliza"
                If Recibo.Recibo IsNot Nothing Then
                    Dim idPoliza As Integer
                    idPoliza = Recibo.Recibo.idPoliza
                    AbrirAp(New ucPolizaSG(idPoliza, Nothing, Nothing), "")
                End If

        End Select

    End Sub

    ''' <summary>
    ''' Reads all chosen files into one list and shows it in the grid. Any exception inside the read
    ''' closes the splash and shows its message. The grid then keeps its previous content, because
    ''' ItemsSource is only replaced after every file has been read.
    ''' </summary>
    Private Sub ucDevolucionSepa_EjecutarAccion(sender As Object, e As DevExpress.Xpf.Bars.ItemClickEventArgs, idAccion As Integer) Handles Me.EjecutarAccion
        Try
            Select Case idAccion
                Case 1

                    Dim fd As New Microsoft.Win32.OpenFileDialog
                    fd.Filter = "Ficheros Devolución Banco|*.*"
                    fd.Multiselect = True
                    Dim res As Boolean?
                    res = fd.ShowDialog()

                    If res = True Then

                        Dim fichero As System.IO.TextReader = Nothing
                        Dim idTipoPagoBancario As Integer
                        ' Looked up once, before any file is read; First throws if the code is
                        ' missing, which reaches the outer handler and shows a message.
                        idTipoPagoBancario = bd.enumeraciones.First(Function(x) x.Codigo = "TIPP.BA").idEnumeracion


                        Try

                            Dim ListadoRecibos As New List(Of ReciboDevuelto)
                            'Leemos los datos del fichero CSV
                            sNombreFichero = fd.FileNames
                            ' The splash is closed in both the catch and the Finally block, so it
                            ' never stays open after a failure.
                            DXSplashScreen.Show(Of tsWPF.SplashScreenJalberen)(StartupLocation:=WindowStartupLocation.CenterScreen)
                            For Each sFichero In fd.FileNames
                                DXSplashScreen.SetState("Leyendo fichero de devoluciones ...")

                                Dim DocumentoDevolucion As Devoluciones.Document = Nothing
                                Try
                                    ' A failed deserialization is swallowed on purpose. The
                                    ' document stays Nothing, and the file is then parsed as
                                    ' fixed-width text.
                                    DocumentoDevolucion = tsl5.Utilidades.DeserializaFichero(sFichero, GetType(Devoluciones.Document))
                                Catch ex As Exception

                                End Try

                                If DocumentoDevolucion IsNot Nothing Then
                                    Dim FechaDevolucion As DateTime
                                    ' Every operation in an XML file takes the report's creation
                                    ' time as its return date.
                                    FechaDevolucion = DocumentoDevolucion.CstmrPmtStsRpt.GrpHdr.CreDtTm
                                    For Each Secuencia In DocumentoDevolucion.CstmrPmtStsRpt.OrgnlPmtInfAndSts
                                        ' Only operations whose status is RJCT become rows; others
                                        ' are skipped.
                                        For Each Operacion In Secuencia.TxInfAndSts.Where(Function(x)
                                                                                              Return x.TxSts = Devoluciones.TransactionIndividualStatus3Code._RJCT
                                                                                          End Function).ToList
                                            Dim Devolucion As ReciboDevuelto
                                            Dim codigoRecibo As String = Operacion.OrgnlEndToEndId.Trim
                                            ' A code without a slash gets one in place of its
                                            ' fifth character, for example "ABCD-000123" becomes
                                            ' "ABCD/000123", matching the stored receipt codes.
                                            If Not codigoRecibo.Contains("/") Then
                                                codigoRecibo = codigoRecibo.Substring(0, 4) + "/" + codigoRecibo.Substring(5)
                                            End If
                                            Dim motivoDevolucion As String
                                            Dim Recibo As bdGestionSeltefen.vf_recibosextendidos
                                            ' Only the first status reason is used; an operation
                                            ' with none makes First throw and aborts the whole
                                            ' read.
                                            motivoDevolucion = Operacion.StsRsnInf.First().Rsn.Item

                                            ' The bank reason code is looked up with the "CAUD."
                                            ' prefix, so reason "XX01" looks for code "CAUD.XX01".
                                            ' When nothing is found, the raw code is kept with an
                                            ' unknown marker and idMotivoDevolucion stays Nothing.
                                            Dim tipoMotivo = bd.enumeraciones.FirstOrDefault(Function(x) x.Codigo = String.Concat("CAUD.", motivoDevolucion))

                                            Devolucion = New ReciboDevuelto
                                            Devolucion.CodigoRecibo = codigoRecibo
                                            If tipoMotivo IsNot Nothing Then
                                                Devolucion.MotivoDevolucion = tipoMotivo.Descripcion
                                                Devolucion.idMotivoDevolucion = tipoMotivo.idEnumeracion
                                            Else
                                                Devolucion.MotivoDevolucion = motivoDevolucion + "** DESCONOCIDA **"
                                            End If
                                            Devolucion.Importe = Operacion.OrgnlTxRef.Amt.Item.Value
                                            Dim Detalle As String
                                            Detalle = ""
                                            ' Unstructured remittance lines are joined with single
                                            ' spaces, and the trailing space is trimmed
                                            ' afterwards.
                                            For Each linea In Operacion.OrgnlTxRef.RmtInf.Ustrd
                                                Detalle = Detalle + linea + " "
                                            Next
                                            Devolucion.Detalle = Detalle.Trim
                                            Devolucion.FechaDevolucion = FechaDevolucion

                                            ' The checks below run in a fixed order, and each one
                                            ' after the paid-date check runs only if no earlier
                                            ' check failed. The message therefore names the first
                                            ' problem found.
                                            Recibo = bd.vf_recibosextendidos.FirstOrDefault(Function(x) x.CodigoRecibo = codigoRecibo)
                                            If Recibo Is Nothing Then
                                                Devolucion.MensajeError = String.Concat("No se encuentra el recibo ", Devolucion.CodigoRecibo)
                                                Devolucion.ContieneErrores = True
                                            Else

                                                Devolucion.Recibo = Recibo
                                                ' The stored code replaces the file's code, so the
                                                ' duplicate check and the save both use the database
                                                ' form.
                                                Devolucion.CodigoRecibo = Recibo.CodigoRecibo
                                                If Recibo.FechaPago IsNot Nothing Then
                                                    Devolucion.MensajeError = "El recibo fue puesto como pagado"
                                                    Devolucion.ContieneErrores = True
                                                End If

                                                If Not Devolucion.ContieneErrores AndAlso
                                                    bd.liquidacionescompaniasrecibos.Any(Function(x) x.idRecibo = Recibo.idRecibo) Then
                                                    Devolucion.MensajeError = "El recibo fue liquidado, devuelto o descobrado a la compañía"
                                                    Devolucion.ContieneErrores = True
                                                End If
                                                If Not Devolucion.ContieneErrores AndAlso
                                                    Math.Round(Devolucion.Importe, 2, MidpointRounding.AwayFromZero) <> Math.Round(Recibo.TotalRecibo.Value, 2, MidpointRounding.AwayFromZero) Then
                                                    Devolucion.MensajeError = "Importe del recibo no coincide con el importe devuelto"
                                                    Devolucion.ContieneErrores = True
                                                End If

                                                If Not Devolucion.ContieneErrores Then
                                                    If Recibo.idTipoPago Is Nothing OrElse
                                                        Recibo.idTipoPago <> idTipoPagoBancario Then
                                                        Devolucion.MensajeError = "El tipo de pago del recibo no es bancario"
                                                        Devolucion.ContieneErrores = True
                                                    End If
                                                End If

                                                If Not Devolucion.ContieneErrores AndAlso
                                                        Recibo.FechaDevolucionBanco IsNot Nothing Then
                                                    Devolucion.MensajeError = "El recibo ya fue marcado como devuelto"
                                                    Devolucion.ContieneErrores = True
                                                End If
                                                If Not Devolucion.ContieneErrores Then
                                                    ' A valid row takes the receipt's stored total, so
                                                    ' the amount shown is the database amount rather
                                                    ' than the bank's.
                                                    Devolucion.Importe = Recibo.TotalRecibo.Value
                                                End If


                                            End If
                                            ' Runs even for rows that already failed and
                                            ' overwrites their message. It compares against every
                                            ' file read so far in this action, so the first
                                            ' occurrence stays selectable and later ones are
                                            ' marked.
                                            If ListadoRecibos.Any(Function(x) x.CodigoRecibo = Devolucion.CodigoRecibo) Then
                                                Devolucion.MensajeError = "El recibo ya fue leido en uno de los ficheros seleccionados"
                                                Devolucion.ContieneErrores = True
                                            End If
                                            ' Only error-free rows start ticked; rows with errors
                                            ' also cannot be edited, because tv_ShowingEditor
                                            ' blocks them.
                                            Devolucion.Seleccionada = Not Devolucion.ContieneErrores
                                            ListadoRecibos.Add(Devolucion)
                                        Next
                                    Next
                                Else

                                    If fichero IsNot Nothing Then fichero.Close()
                                    ' Read as ISO-8859-1, so each character is one byte and the
                                    ' fixed column positions below hold.
                                    fichero = New System.IO.StreamReader(sFichero, System.Text.Encoding.GetEncoding("ISO-8859-1"))
                                    Dim sLinea As String
                                    sLinea = fichero.ReadLine
                                    Dim FechaDevolucion As Date
                                    ' Until a "22" record is read, returns in this file get
                                    ' today's date.
                                    FechaDevolucion = Now.Date
                                    While sLinea IsNot Nothing
                                        Dim TipoRegistro As String


                                        TipoRegistro = sLinea.Substring(0, 2)
                                        ' Only record types "22" and "23" are used; any other line
                                        ' is skipped.
                                        Select Case TipoRegistro
                                            Case "22"
                                                ' Columns 45 to 52 hold the date that applies to
                                                ' every following "23" record, until the next "22"
                                                ' record.
                                                FechaDevolucion = sLinea.Substring(45, 8).FechaStringADate(True).Value
                                                'Campo 2.49 Impagado y motivo del impago. Alfanumérico (02)
                                                ' Q Q ESPACIO o T o (De 1 a 5) ESPACIO 
                                                'Q alfabético o N numérico y se identificará el motivo de la devolución según el listado de la página siguiente.
                                                'T indica que el Tercero es quien ha impagado el recibo por lo que deberá asumir el coste de la devolución.
                                                'Deja un espacio a continuación con independencia de si lleva un código o T el contenido de una de estas posiciones.

                                            Case "23"
                                                Dim Devolucion As ReciboDevuelto
                                                Dim codigoRecibo As String
                                                Dim MotivoDevolucion As String
                                                Dim Recibo As bdGestionSeltefen.vf_recibosextendidos
                                                ' The code is built from columns 10 to 13 and 15 to
                                                ' 39 (trimmed), joined with a slash.
                                                codigoRecibo = sLinea.Substring(10, 4) + "/" + sLinea.Substring(15, 25).Trim

                                                If Not codigoRecibo.Contains("/") Then
                                                    codigoRecibo = codigoRecibo.Substring(0, 4) + "/" + codigoRecibo.Substring(5)
                                                End If
                                                ' The reason is the four characters at columns 581
                                                ' to 584 and is resolved with the same "CAUD."
                                                ' lookup as the XML branch.
                                                MotivoDevolucion = sLinea.Substring(581, 4)

                                                Dim tipoMotivo = bd.enumeraciones.FirstOrDefault(Function(x) x.Codigo = String.Concat("CAUD.", MotivoDevolucion))

                                                Devolucion = New ReciboDevuelto
                                                Devolucion.CodigoRecibo = codigoRecibo
                                                If tipoMotivo IsNot Nothing Then
                                                    Devolucion.MotivoDevolucion = tipoMotivo.Descripcion
                                                    Devolucion.idMotivoDevolucion = tipoMotivo.idEnumeracion
                                                Else
                                                    Devolucion.MotivoDevolucion = MotivoDevolucion + "** DESCONOCIDA **"
                                                End If
                                                ' Eleven digits in cents, for example "00000012345"
                                                ' gives 123.45. As in the XML branch, this amount
                                                ' is compared against the receipt total.
                                                Devolucion.Importe = sLinea.Substring(88, 11) / 100
                                                ' Columns 441 to 580 are kept as the detail,
                                                ' untrimmed.
                                                Devolucion.Detalle = sLinea.Substring(441, 140)
                                                Devolucion.FechaDevolucion = FechaDevolucion

                                                ' Same checks and order as the XML branch, except
                                                ' that the code is not replaced by the stored one
                                                ' and the amount is not overwritten.
                                                Recibo = bd.vf_recibosextendidos.FirstOrDefault(Function(x) x.CodigoRecibo = Devolucion.CodigoRecibo)
                                                If Recibo Is Nothing Then
                                                    Devolucion.MensajeError = "No se encuentra el recibo " + Devolucion.CodigoRecibo.ToString
                                                    Devolucion.ContieneErrores = True
                                                Else

                                                    Devolucion.Recibo = Recibo
                                                    If Recibo.FechaPago IsNot Nothing Then
                                                        Devolucion.MensajeError = "El recibo fue puesto como pagado"
                                                        Devolucion.ContieneErrores = True
                                                    End If
                                                    If Not Devolucion.ContieneErrores AndAlso
                                                        bd.liquidacionescompaniasrecibos.Any(Function(x) x.idRecibo = Recibo.idRecibo) Then
                                                        Devolucion.MensajeError = "El recibo fue liquidado, devuelto o descobrado a la compañía"
                                                        Devolucion.ContieneErrores = True
                                                    End If
                                                    If Not Devolucion.ContieneErrores AndAlso
                                                        Math.Round(Devolucion.Importe, 2) <> Recibo.TotalRecibo Then
                                                        Devolucion.MensajeError = "Importe del recibo no coincide con el importe devuelto"
                                                        Devolucion.ContieneErrores = True
                                                    End If
                                                    If Not Devolucion.ContieneErrores Then
                                                        If Recibo.idTipoPago Is Nothing OrElse
                                                            Recibo.idTipoPago <> idTipoPagoBancario Then
                                                            Devolucion.MensajeError = "El tipo de pago del recibo no es bancario"
                                                            Devolucion.ContieneErrores = True
                                                        End If
                                                    End If

                                                    If Not Devolucion.ContieneErrores AndAlso
                                                            Recibo.FechaDevolucionBanco IsNot Nothing Then
                                                        Devolucion.MensajeError = "El recibo ya fue marcado como devuelto"
                                                        Devolucion.ContieneErrores = True
                                                    End If


                                                End If
                                                If ListadoRecibos.Any(Function(x) x.CodigoRecibo = Devolucion.CodigoRecibo) Then
                                                    Devolucion.MensajeError = "El recibo ya fue leido en uno de los ficheros seleccionados"
                                                    Devolucion.ContieneErrores = True
                                                End If
                                                Devolucion.Seleccionada = Not Devolucion.ContieneErrores
                                                ListadoRecibos.Add(Devolucion)
                                        End Select

                                        sLinea = fichero.ReadLine()

                                    End While

                                End If
                            Next

                            ' The grid gets the full list, including rows with errors, so the user
                            ' can see why they were not ticked.
                            gc.ItemsSource = ListadoRecibos

                            ' Save is enabled whenever at least one row was read, even if every
                            ' row has errors, and disabled by a read that finds none.
                            If ListadoRecibos.Count > 0 Then
                                ContenedorAplicacion.btGuardar.IsEnabled = True
                            Else
                                ContenedorAplicacion.btGuardar.IsEnabled = False
                            End If

                        Catch ex As Exception
                            If DXSplashScreen.IsActive Then
                                DXSplashScreen.Close()
                            End If
                            ' The message is shown after the splash is closed, so the dialog is
                            ' not hidden behind it.
                            DXMessageBox.Show(ex.Message, "Atención", Windows.MessageBoxButton.OK)
                        Finally
                            Try
                                If DXSplashScreen.IsActive Then
                                    DXSplashScreen.Close()
                                End If
                                If fichero IsNot Nothing Then
                                    fichero.Close()
                                End If
                            Catch ex As Exception

                            End Try

                        End Try


                    End If

            End Select

        Catch ex As Exception
            If DXSplashScreen.IsActive Then
                DXSplashScreen.Close()
            End If
            DXMessageBox.Show(ex.Message, "Atención", Windows.MessageBoxButton.OK)
        End Try

    End Sub

    ''' <summary>
    ''' Writes the save itself. Cancelar is set to True before any work, so it stays True whether
    ''' this finishes or throws.
    ''' </summary>
    Private Sub ucDevolucionSepa_AntesGuardar(sender As Object, e As DevExpress.Xpf.Bars.ItemClickEventArgs, ByRef Cancelar As Boolean, ByRef MensajesError As Hashtable, EliminacionManual As Integer) Handles Me.AntesGuardar
        Cancelar = True
        ' Commits any pending checkbox edit, so the Seleccionada values read below match what the
        ' user sees.
        tvRecibos.CommitEditing()

        Dim AhoraDia As Date
        ' The database server's current time, used as the date of each stored file.
        AhoraDia = bbdd.AhoraMysql(bd)

        Dim Devoluciones As List(Of ReciboDevuelto)

        Dim idEstadoDevuelto As Integer
        Dim idTipoFichero As Integer

        idEstadoDevuelto = bd.enumeraciones.First(Function(x) x.Codigo = "SITR.DB").idEnumeracion
        idTipoFichero = bd.enumeraciones.First(Function(x) x.Codigo = "TIPFIC.DEVSEPA").idEnumeracion

        ' Only ticked rows are written; rows with errors cannot be ticked, so each of them had a
        ' matching receipt when it was read.
        Devoluciones = CType(gc.ItemsSource, List(Of ReciboDevuelto)).Where(Function(x) x.Seleccionada).ToList

        Dim Contador As bdGestionSeltefen.enumeraciones
        ' The counter is incremented and saved on its own before any receipt changes. The same
        ' value is used below to stamp the rows with that generation number.
        Contador = bd.enumeraciones.First(Function(x) x.Codigo = "CONT.NUMGEN")

        Contador.ValorNumerico1 += 1
        bd.SaveChanges()

        For Each Devolucion In Devoluciones
            Dim Recibo As bdGestionSeltefen.recibos
            Recibo = bd.recibos.First(Function(x) x.CodigoRecibo = Devolucion.CodigoRecibo)
            Recibo.FechaDevolucionBanco = Devolucion.FechaDevolucion
            ' Stays Nothing when the reason code was not found during the read.
            Recibo.idCausaDevolucion = Devolucion.idMotivoDevolucion
            Recibo.idSituacion = idEstadoDevuelto
        Next

        ' Every chosen file is stored as bytes with the same description and type. A read failure
        ' is rethrown and ends the save before the second SaveChanges.
        For Each x In sNombreFichero
            Try
                Dim nuevoFichero As New bdGestionSeltefen.ficheros
                nuevoFichero.Fecha = AhoraDia
                nuevoFichero.Descripcion = "DEVOLUCION SEPA 19.15"
                nuevoFichero.NombreFichero = IO.Path.GetFileName(x)
                nuevoFichero.Fichero = IO.File.ReadAllBytes(x)
                nuevoFichero.idTipo = idTipoFichero

                bd.ficheros.AddObject(nuevoFichero)


            Catch ex As Exception
                Throw New Exception(ex.Message, ex)
            End Try
        Next

        ' Writes the receipt changes and the stored files together in one call.
        bd.SaveChanges()

        ' Runs after the changes are saved and fills FechaCreacion only on rows that have none and
        ' carry the generation number taken above.
        bd.ExecuteStoreCommand("UPDATE registrosactualizados " &
                               " SET FechaCreacion=Now() where FechaCreacion Is null and NumeroGeneracion={0};", Contador.ValorNumerico1)
        ' The grid is cleared, and the message reports how many receipts were updated.
        gc.ItemsSource = Nothing
        DXMessageBox.Show("Se han marcado " +
                             Devoluciones.Count.ToString + " Recibos como devueltos ", "Atención")



    End Sub

    ''' <summary>
    ''' Rows with errors cannot enter edit mode, so their checkbox cannot be ticked.
    ''' </summary>
    Private Sub tv_ShowingEditor(sender As Object, e As ShowingEditorEventArgs) Handles tvRecibos.ShowingEditor
        Dim Devolucion As ReciboDevuelto

        Devolucion = gc.GetRow(e.RowHandle)
        If Devolucion.ContieneErrores Then
            e.Cancel = True
            e.Handled = True
        End If

    End Sub

    ''' <summary>
    ''' Save is turned off again after a cancelled save, until a new read enables it.
    ''' </summary>
    Private Sub ucDevolucionSepa_DespuesCancelarGuardar(sender As Object, e As DevExpress.Xpf.Bars.ItemClickEventArgs, OpcionGuardado As Integer) Handles Me.DespuesCancelarGuardar
        ContenedorAplicacion.btGuardar.IsEnabled = False
    End Sub

    ''' <summary>
    ''' Refreshes the grid after each edit, so values derived from the row, such as
    ''' ImporteSeleccionado, are read again.
    ''' </summary>
    Private Sub tvRecibos_CellValueChanged(sender As Object, e As CellValueChangedEventArgs) Handles tvRecibos.CellValueChanged
        gc.RefreshData()
    End Sub

    ''' <summary>
    ''' One grid row per returned operation: the imported values, the matched receipt, and the
    ''' outcome of the checks.
    ''' </summary>
    Friend Class ReciboDevuelto

        Public Property Seleccionada As Boolean
        Public Property CodigoRecibo As String
        Public Property Importe As Double
        ''' <summary>
        ''' Gives Importe when the row is ticked and 0 otherwise, for example 50.00 or 0.
        ''' </summary>
        Public ReadOnly Property ImporteSeleccionado As Double
            Get
                If Seleccionada Then
                    Return Importe
                Else
                    Return 0
                End If
            End Get
        End Property
        ''' <summary>
        ''' Stays Nothing when no receipt matched the code, and ap_Enlazar then opens nothing.
        ''' </summary>
        Public Property Recibo As bdGestionSeltefen.vf_recibosextendidos
        Public Property Detalle As String
        Public Property FechaDevolucion As Date
        ''' <summary>
        ''' Nullable because an unknown reason code has no enumeration id.
        ''' </summary>
        Public Property idMotivoDevolucion As Integer?
        Public Property MotivoDevolucion As String
        ''' <summary>
        ''' Set by any failed check; it decides the initial tick and blocks editing.
        ''' </summary>
        Public Property ContieneErrores As Boolean
        Public Property MensajeError As String

    End Class

End Class
