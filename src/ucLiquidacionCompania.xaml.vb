' Loads the receipts that have a payment date up to today on the database clock, an invoicing date
' and no bank-return date, and shows them in a grid. The control runs in one of two modes, chosen
' by whether OtrosParametros contains "LIQPENCIA": a read-only pending listing, or a settlement
' mode where the user selects rows and saves. In settlement mode the save is taken over by the
' AntesGuardar handler. It groups the selection by CodigoCia, attaches a new
' liquidacionescompanias row to each company's open pagosliquidacionescias, and writes export
' files into the chosen directory. The mode flag and the bd context are fields read by most
' members, so both must be set before the title, load, permission and save code runs.
Imports System.Windows
Imports bdGestionSeltefen
Imports DevExpress.Xpf.Core
Imports DevExpress.Xpf.Grid
Imports DevExpress.Xpf.LayoutControl
Imports tsl5.Extensiones
Imports tsWPF

Public Class ucLiquidacionCompania
    Inherits tsUserControl

    ''' <summary>
    ''' Entity context created by ObtieneBD; the receipt query, the permission lookup and the whole
    ''' settlement write through this one instance.
    ''' </summary>
    Dim bd As bdGestionSeltefen.gestionseltefenEntities
    ''' <summary>
    ''' True for the read-only pending listing, false for settlement mode; set only by the
    ''' OtrosParametrosEstablecido handler.
    ''' </summary>
    Dim _ListadoPendienteLiquidar As Boolean = False


    Public Overrides ReadOnly Property idRegistroAplicacionActual() As String
        Get
            ' Boolean.ToString yields "True" or "False", so the two modes report different
            ' identifiers.
            Return "LiquidacionCompañias" & _ListadoPendienteLiquidar.ToString
        End Get
    End Property

    Public Overrides ReadOnly Property DescripcionRegistro As String
        Get
            Return "Recibos"
        End Get
    End Property

    Public Overrides ReadOnly Property NombreTablaBase As String
        Get
            Return "recibos"
        End Get
    End Property

    ''' <summary>
    ''' No secondary sources are needed; the grid's only data is assigned in ObtieneRecibosAsync.
    ''' </summary>
    Public Overrides Sub EstableceDataContextSecundarios(Optional Background As Boolean = False)

    End Sub

    Public Overrides Sub EstableceTitulo()
        If Not _ListadoPendienteLiquidar Then
            CType(docpanel, DevExpress.Xpf.Docking.BaseLayoutItem).Caption = "Liquidación de Recibos a Compañías"
        Else
            CType(docpanel, DevExpress.Xpf.Docking.BaseLayoutItem).Caption = "Listado de Liquidaciones Pendientes a Compañías"
        End If
    End Sub
    Public Overrides Sub Cargado()
        ' Listing mode only hides the filter group. Settlement mode hides the gcFecIniLiqCia
        ' column, makes gc the selection grid, turns selection on and shows the save button that
        ' leads to AntesGuardar.
        AgregaTodosCampos(gc, GetType(vf_recibosextendidos_lc), False, True)
        HabilitarRefresco = False
        If _ListadoPendienteLiquidar Then
            lgFiltros.Visibility = Windows.Visibility.Collapsed
        Else
            gcFecIniLiqCia.Visible = False
            GridSeleccion = gc
            ContenedorAplicacion.btSeleccionar.IsChecked = True
            ContenedorAplicacion.btGuardar.IsVisible = True
        End If
    End Sub
    ''' <summary>
    ''' Always returns NavegandoTabla without waiting for the data. ObtieneRecibosAsync is an Async
    ''' Sub that catches its own errors, so this Catch only sees exceptions raised before that call
    ''' starts.
    ''' </summary>
    Public Overrides Function EstableceDCPrincipal(Optional Background As Boolean = False, Optional FuerzaNuevo As Boolean = False, Optional Refrescar As Boolean = False) As Comun.EstadosAplicacion
        Try
            ObtieneRecibosAsync(bd, Background)
        Catch ex As Exception
            If DXSplashScreen.IsActive Then
                DXSplashScreen.Close()
            End If
            DXMessageBox.Show(ex.Message, "Error")
        End Try
        Return Comun.EstadosAplicacion.NavegandoTabla
    End Function

    Public Overrides Function ObtieneBD() As Object
        ' A fresh context is created on every call and kept in the field, replacing any earlier
        ' one.
        bd = bdGestionSeltefen.gestionseltefenEntities.NuevoContexto(False, False, True, Nothing, True, Nothing)
        Return bd
    End Function

    Public Overrides Function ObtienePermisos() As tsWPF.Permisos
        ' Starts from the user's rights on "AP.CONTABILIDAD", then narrows them: no creating or
        ' deleting in either mode. Modify survives only in settlement mode, so Modificar True
        ' becomes False in the listing.
        Dim p As tsWPF.Permisos = bdGestionSeltefen.Utilidades.ObtienePermisos(bd, "AP.CONTABILIDAD", bdGestionSeltefen.Utilidades.dsc.idUsuario)
        p.Eliminar = False
        p.Nuevos = False
        p.Modificar = p.Modificar And Not _ListadoPendienteLiquidar
        Return p
    End Function

    ''' <summary>
    ''' Opens the receipt or the policy of the row in gc.CurrentItem when a link cell is activated.
    ''' Any other column is ignored.
    ''' </summary>
    Private Sub ap_Enlazar(Celda As DevExpress.Xpf.Grid.EditGridCellData, Defecto As Boolean) Handles Me.Enlazar
        Dim rl As bdGestionSeltefen.vf_recibosextendidos_lc = gc.CurrentItem

        ' The field name is lowercased, so the match does not depend on the column name's casing.
        Select Case Celda.Column.FieldName.ToLower
            Case "codigorecibo"
                Dim idRecibo As Integer = rl.idRecibo
                AbrirAp(New ucRecibo(idRecibo, Nothing, Nothing), "")
            Case "numeropoliza"
                Dim idPoliza As Integer = rl.idPoliza
                AbrirAp(New ucPolizaSG(idPoliza, Nothing, Nothing), "")
            Case Else
                Exit Sub
        End Select
    End Sub
    Public Function ObtieneRecibos() As List(Of bdGestionSeltefen.vf_recibosextendidos_lc)
        Dim Lista As List(Of bdGestionSeltefen.vf_recibosextendidos_lc) = Nothing
        Try
            ' The date part of the database server's current time, not the local clock, is the
            ' cut-off for FechaPago.
            Dim Hoy As Date = tsl5.bbdd.AhoraMysql(bd).Date
            ' Only FechaPago.Value is read, and AndAlso guards it; the non-short-circuit And terms
            ' just test HasValue. A row paid today, invoiced and never returned is kept; one with
            ' FechaPago tomorrow or any FechaDevolucionBanco is dropped.
            Lista = bd.vf_recibosextendidos_lc.Where(Function(x) x.FechaPago.HasValue AndAlso x.FechaPago.Value <= Hoy And x.FechaFacturacion.HasValue And x.FechaDevolucionBanco.HasValue = False).ToList()
        Catch ex As Exception
            ' Rewraps with the same message and keeps the original as the inner exception for the
            ' callers' handlers.
            Throw New Exception(ex.Message, ex)
        End Try
        Return Lista
    End Function

    ''' <summary>
    ''' In background mode the container is disabled and the query runs on a thread-pool thread.
    ''' Otherwise a splash screen is shown and the query runs on the calling thread. The Finally
    ''' block re-enables the container and closes the splash on both paths, including after an
    ''' error.
    ''' </summary>
    Public Async Sub ObtieneRecibosAsync(bd As bdGestionSeltefen.gestionseltefenEntities, Background As Boolean)
        Try
            Dim Lista As New List(Of bdGestionSeltefen.vf_recibosextendidos_lc)
            If Background Then
                ContenedorAplicacion.IsEnabled = False
                ' The lambda assigns the captured local, so Lista holds the result once the Await
                ' resumes.
                Await Task.Run(Sub() Lista = ObtieneRecibos())
            Else
                If Not DXSplashScreen.IsActive Then DXSplashScreen.Show(Of SplashScreenJalberen)(System.Windows.WindowStartupLocation.CenterScreen)
                DXSplashScreen.SetState("Buscando Recibos ...")
                Lista = ObtieneRecibos()
            End If
            ' The same list instance becomes both the grid source and the control's DataContext.
            gc.ItemsSource = Lista
            DataContext = Lista
        Catch ex As Exception
            If DXSplashScreen.IsActive Then DXSplashScreen.Close()
            DXMessageBox.Show(ex.Message, "Error")
        Finally
            ContenedorAplicacion.IsEnabled = True
            If DXSplashScreen.IsActive Then DXSplashScreen.Close()
        End Try
    End Sub

    ''' <summary>
    ''' Cancelar is set first so the framework's normal save never runs. Everything here is
    ''' persisted by explicit SaveChanges calls.
    ''' </summary>
    Private Sub ucLiquidacionCompania_AntesGuardar(sender As Object, e As DevExpress.Xpf.Bars.ItemClickEventArgs, ByRef Cancelar As Boolean, ByRef MensajesError As Collections.Hashtable, EliminacionManual As Integer) Handles Me.AntesGuardar
        Try
            Cancelar = True
            Dim Seleccion As List(Of vf_recibosextendidos_lc) = gc.ElementosSeleccionados.Cast(Of vf_recibosextendidos_lc).ToList
            If Seleccion.Count = 0 Then
                DevExpress.Xpf.Core.DXMessageBox.Show("No se ha seleccionado ningún recibo")
            ElseIf beDirectorioManual.EditValue Is Nothing OrElse Not IO.Directory.Exists(beDirectorioManual.EditValue.ToString) Then
                DevExpress.Xpf.Core.DXMessageBox.Show("Indique primero el directorio donde se colocarán los ficheros de las compañías", "Atención")
            ElseIf gc.ItemsSource Is Nothing Then
                DevExpress.Xpf.Core.DXMessageBox.Show("No se ha seleccionado ningún recibo", "Atención")
            Else

                Dim Hoy As Date = tsl5.bbdd.AhoraMysql(bd).Date

                ' A settlement needs an unclosed accounting year whose range covers today. If none
                ' exists, the exception is raised before the splash and before any data change,
                ' and it ends in the Catch below.
                Dim EjercicioAbierto As ejercicioscontables = bd.ejercicioscontables.FirstOrDefault(Function(x) x.FechaInicio <= Hoy And x.FechaFin >= Hoy And Not x.FechaCierre.HasValue)
                If EjercicioAbierto Is Nothing Then
                    Throw New Exception("No existe ningún ejercicio contable abierto para la fecha " & Hoy.ToString)
                End If
                ' Groups the selection by company code in ascending order. For codes 0008, 0002
                ' and 0008 this gives two groups: 0002 with one receipt, then 0008 with two.
                Dim recscia = Seleccion.GroupBy(Function(x) x.CodigoCia).OrderBy(Function(x) x.First.CodigoCia).ToList

                Dim idLiq As Integer
                With recscia

                    If Not DXSplashScreen.IsActive Then DXSplashScreen.Show(Of SplashScreenJalberen)(System.Windows.WindowStartupLocation.CenterScreen)
                    DXSplashScreen.SetState("Liquidando Recibos ...")

                    ' First throws if the enumeration code is missing, which aborts the settlement
                    ' before anything is written.
                    idLiq = bd.enumeraciones.First(Function(x) x.Codigo = "TIPLIQ.LIQUIDACION").idEnumeracion
                    Dim Fecha As Date = tsl5.bbdd.AhoraMysql(bd)
                    ' Increments the generation counter and saves at once, so every liquidation in
                    ' this run shares one number. The increment stays saved even if a later step
                    ' fails.
                    Dim EnumNumGen As bdGestionSeltefen.enumeraciones = bd.enumeraciones.First(Function(x) x.Codigo = "CONT.NUMGEN")
                    With EnumNumGen
                        .ValorNumerico1 += 1
                    End With
                    bd.SaveChanges()

                    ' All companies are loaded once; First below throws if a group's code has no
                    ' matching company.
                    Dim li As List(Of bdGestionSeltefen.companias) = bd.companias.ToList
                    For Each rs In recscia
                        Dim cia = li.First(Function(X) X.Codigo = rs.First.CodigoCia)
                        ' An existing payment without FechaPago is reused, so successive runs
                        ' accumulate into the same open payment until it is paid.
                        Dim pc = bd.pagosliquidacionescias.FirstOrDefault(Function(x) Not x.FechaPago.HasValue AndAlso x.idCia = cia.idCompania)
                        If pc Is Nothing Then
                            pc = New pagosliquidacionescias()
                            bd.pagosliquidacionescias.AddObject(pc)
                            With pc
                                .idCia = cia.idCompania
                                .FechaCreacion = Now
                            End With
                        End If
                        Dim lc As New bdGestionSeltefen.liquidacionescompanias
                        With lc
                            .idTipoLiquidacion = idLiq
                            .Fecha = Fecha
                            .ReferenciaHP = "*NUEVO*"
                            .NumeroGeneracion = EnumNumGen.ValorNumerico1
                            ' The company total is the sum of LiquidoCia rounded to two decimals,
                            ' with midpoints rounded away from zero; 20.125 becomes 20.13.
                            .Importe = Math.Round(rs.Sum(Function(x) x.LiquidoCia), 2, MidpointRounding.AwayFromZero)
                        End With
                        bd.liquidacionescompanias.AddObject(lc)
                        ' Assigning the navigation property adds lc to pc.liquidacionescompanias,
                        ' so the next line's sum includes it. An open payment already holding
                        ' 100.00 therefore becomes 120.13 with the example above.
                        lc.pagosliquidacionescias = pc
                        pc.ImporteLiquidaciones = Math.Round(pc.liquidacionescompanias.Sum(Function(x) x.Importe), 2, MidpointRounding.AwayFromZero)

                        'genera el fichero de la liquidación
                        Select Case cia.Codigo
                            Case "0002"
                                GeneraFicheroLiq_0002(beDirectorioManual.EditValue.ToString, rs)
                            Case "0008"
                                GeneraFicheroLiq_0008(beDirectorioManual.EditValue.ToString, rs)
                            Case "0025"
                                GeneraFicheroLiq_0025(beDirectorioManual.EditValue.ToString, rs)
                            Case "0037"
                                GeneraFicheroLiq_0037(beDirectorioManual.EditValue.ToString, rs)
                            Case Else

                        End Select
                        GeneraFicheroLiqGenerico(beDirectorioManual.EditValue.ToString, rs)
                        ' One detail row per receipt, carrying the LiquidoCia of the matching
                        ' selected row.
                        For Each r In rs
                            Dim rc = Seleccion.First(Function(x) x.idRecibo = r.idRecibo)
                            Dim rcl As New bdGestionSeltefen.liquidacionescompaniasrecibos
                            rcl.idRecibo = r.idRecibo
                            rcl.Importe = rc.LiquidoCia
                            lc.liquidacionescompaniasrecibos.Add(rcl)
                        Next
                        ' Each company is committed separately. If a later company fails, earlier
                        ' companies' records and files are already in place.
                        bd.SaveChanges()
                    Next

                    ' Stamps the creation time on registrosactualizados rows of this run's
                    ' generation number that still have no FechaCreacion.
                    bd.ExecuteStoreCommand("UPDATE registrosactualizados  SET FechaCreacion=Now() where FechaCreacion Is null and NumeroGeneracion=" & EnumNumGen.ValorNumerico1.ToString & ";")

                    ' Clears the grid so the settled receipts are no longer shown; nothing reloads
                    ' them here.
                    gc.ItemsSource = Nothing

                    DXSplashScreen.SetState("Generando Excel todos los recibos ...")
                    ' A combined workbook of every selected receipt, sorted by company then
                    ' receipt number, through the List overload.
                    GeneraFicheroLiqGenerico(beDirectorioManual.EditValue.ToString, Seleccion.OrderBy(Function(x) x.Compania).ThenBy(Function(x) x.NumeroRecibo).ToList)

                End With
            End If
            If DXSplashScreen.IsActive Then DXSplashScreen.Close()
        Catch ex As Exception
            If DXSplashScreen.IsActive Then DXSplashScreen.Close()
            ErrorNoControladoAp(Me, ex)
            DXMessageBox.Show(ex.Message, "Error")
        End Try
    End Sub

    ''' <summary>
    ''' Row shape handed to IEnumerableAExcel by the 0037 export and both generic exports.
    ''' </summary>
    Private Class ReciboLiquidado
        Public Property NumeroPoliza As String
        Public Property Tomador As String
        Public Property NumeroRecibo As String
        Public Property FechaEfecto As Date
        Public Property Importe As Double
        Public Property Comisión As Double
        Public Property Líquido As Double
    End Class
    ''' <summary>
    ''' Writes the same trimmed receipt numbers to a .txt and, with a header line, to a .csv.
    ''' </summary>
    Private Sub GeneraFicheroLiq_0002(Directorio As String, recscia As System.Linq.IGrouping(Of String, vf_recibosextendidos_lc))
        Try
            Dim fichero As String = Directorio & "\0002-" & Now.ToString("yyyyMMddhhmmss") & ".txt"
            Dim fichero2 As String = Directorio & "\0002-" & Now.ToString("yyyyMMddhhmmss") & ".csv"
            Dim cont As Integer
            ' Each name uses a yyyyMMddhhmmss stamp; while a file of that name exists, "-1", "-2"
            ' and so on are appended. Now is read again on each attempt.
            While IO.File.Exists(fichero)
                cont += 1
                fichero = Directorio & "\0002-" & Now.ToString("yyyyMMddhhmmss") & "-" & cont.ToString & ".txt"
            End While
            cont = 0
            While IO.File.Exists(fichero2)
                cont += 1
                fichero2 = Directorio & "\0002-" & Now.ToString("yyyyMMddhhmmss") & "-" & cont.ToString & ".csv"
            End While
            Using myWriter As System.IO.TextWriter = New System.IO.StreamWriter(fichero)
            Using myWriter2 As System.IO.TextWriter = New System.IO.StreamWriter(fichero2)
            myWriter2.WriteLine("NumeroRecibo")
            For Each ri In recscia.OrderBy(Function(x) x.NumeroRecibo)
                Dim re As String = ri.NumeroRecibo.Trim
                ' A trailing non-digit is dropped, so "12345A" is written as "12345". An empty
                ' number makes Substring throw, and the Catch rewraps that error.
                Dim UltimoDCtrl As String = re.Substring(re.Length - 1, 1)
                If Not "0123456789".Contains(UltimoDCtrl) Then
                    re = re.Substring(0, re.Length - 1)
                End If
                myWriter.WriteLine(re)
                myWriter2.WriteLine(re)
            Next
            ' The explicit Close calls run before the Using blocks dispose the same writers.
            myWriter.Flush()
            myWriter.Close()
            myWriter2.Flush()
            myWriter2.Close()
            End Using
            End Using
        Catch ex As Exception
            Throw New Exception(ex.Message, ex)
        End Try
    End Sub
    ''' <summary>
    ''' Text file only, with no local handler, so errors reach AntesGuardar's Catch. A number ending
    ''' in a non-digit is replaced by Acortar(10) of the untrimmed value; otherwise the trimmed
    ''' number is written.
    ''' </summary>
    Private Sub GeneraFicheroLiq_0008(Directorio As String, recscia As System.Linq.IGrouping(Of String, vf_recibosextendidos_lc))
        Dim fichero As String = Directorio & "\0008-" & Now.ToString("yyyyMMddhhmmss") & ".txt"
        Dim cont As Integer
        While IO.File.Exists(fichero)
            cont += 1
            fichero = Directorio & "\0008-" & Now.ToString("yyyyMMddhhmmss") & "-" & cont.ToString & ".txt"
        End While
        Using myWriter As System.IO.TextWriter = New System.IO.StreamWriter(fichero)
        For Each ri In recscia.OrderBy(Function(x) x.NumeroRecibo)
            Dim re As String = ri.NumeroRecibo.Trim
            Dim UltimoDCtrl As String = re.Substring(re.Length - 1, 1)
            If Not "0123456789".Contains(UltimoDCtrl) Then
                re = ri.NumeroRecibo.Acortar(10)
            End If
            myWriter.WriteLine(re)
        Next
        myWriter.Flush()
        myWriter.Close()
        End Using
    End Sub

    Private Sub GeneraFicheroLiq_0025(Directorio As String, recscia As System.Linq.IGrouping(Of String, vf_recibosextendidos_lc))
        'primera columna: 'NUMERO RECIBO', segunda columna 'IMPORTE RECIBO'
        Dim fichero As String = Directorio & "\0025-" & Now.ToString("yyyyMMddhhmmss") & ".xls"
        Dim cont As Integer
        While IO.File.Exists(fichero)
            cont += 1
            fichero = Directorio & "\0025-" & Now.ToString("yyyyMMddhhmmss") & "-" & cont.ToString & ".xls"
        End While
        ' No header row: column A holds the receipt number and column B the TotalRecibo rounded
        ' like the settlement amounts, starting at row 1. A null TotalRecibo throws.
        Using documento As New DevExpress.Spreadsheet.Workbook
        ' cont is reused as the row counter after the file-name search.
        cont = 0
        For Each ri In recscia.OrderBy(Function(x) x.NumeroRecibo)
            cont += 1
            documento.Worksheets(0).Cells("A" & cont.ToString).SetValue(ri.NumeroRecibo)
            documento.Worksheets(0).Cells("B" & cont.ToString).SetValue(Math.Round(ri.TotalRecibo.Value, 2, MidpointRounding.AwayFromZero))
        Next
        documento.SaveDocument(fichero)
        End Using
    End Sub
    ''' <summary>
    ''' Exports the group in its grouping order, unsorted, as the bytes that IEnumerableAExcel
    ''' returns. Null TotalRecibo or TotalComision throws.
    ''' </summary>
    Private Sub GeneraFicheroLiq_0037(Directorio As String, recscia As System.Linq.IGrouping(Of String, vf_recibosextendidos_lc))
        Dim fichero As String = Directorio & "\0037-" & Now.ToString("yyyyMMddhhmmss") & ".xls"
        Dim cont As Integer
        While IO.File.Exists(fichero)
            cont += 1
            fichero = Directorio & "\0037-" & Now.ToString("yyyyMMddhhmmss") & "-" & cont.ToString & ".xls"
        End While
        'pasamos a definir una clase con las columnas a exportar:
        'Número Recibo, Número de Póliza, Tomador, Fecha Efecto, Importe, Comisión y Líquido
        Dim recs As List(Of ReciboLiquidado) = recscia.Select(Function(x) New ReciboLiquidado With
        {
        .NumeroRecibo = x.NumeroRecibo,
        .NumeroPoliza = x.NumeroPoliza,
        .Tomador = x.Tomador,
        .FechaEfecto = x.FechaEfecto,
        .Importe = x.TotalRecibo.Value,
        .Comisión = x.TotalComision.Value,
        .Líquido = x.LiquidoCia
        }).ToList

        Dim bytes As Byte() = tsWPF.Utilidades.Varias.IEnumerableAExcel(Of ReciboLiquidado)(recs)
        IO.File.WriteAllBytes(fichero, bytes)
    End Sub
    Private Sub GeneraFicheroLiqGenerico(Directorio As String, recscia As System.Linq.IGrouping(Of String, vf_recibosextendidos_lc))
        ' The file is named after the group's company code, taken from its first receipt.
        Dim fichero As String = Directorio & "\" & recscia.First.CodigoCia & "-" & Now.ToString("yyyyMMddhhmmss") & ".xlsx"
        Dim cont As Integer
        While IO.File.Exists(fichero)
            cont += 1
            fichero = Directorio & "\" & recscia.First.CodigoCia & "-" & Now.ToString("yyyyMMddhhmmss") & "-" & cont.ToString & ".xlsx"
        End While
        'pasamos a definir una clase con las columnas a exportar:
        'Número Recibo, Número de Póliza, Tomador, Fecha Efecto, Importe, Comisión y Líquido
        Dim recs As List(Of ReciboLiquidado) = recscia.Select(Function(x) New ReciboLiquidado With
        {
        .NumeroRecibo = x.NumeroRecibo,
        .NumeroPoliza = x.NumeroPoliza,
        .Tomador = x.Tomador,
        .FechaEfecto = x.FechaEfecto,
        .Importe = x.TotalRecibo.Value,
        .Comisión = x.TotalComision.Value,
        .Líquido = x.LiquidoCia
        }).ToList

        Dim bytes As Byte() = tsWPF.Utilidades.Varias.IEnumerableAExcel(Of ReciboLiquidado)(recs)
        IO.File.WriteAllBytes(fichero, bytes)
    End Sub
    'esta es la que debería retornarnos siempre las liquidaciones de los recibos generados con la compañía
    Private Sub GeneraFicheroLiqGenerico(Directorio As String, recs As List(Of vf_recibosextendidos_lc))
        ' Same layout as the per-company generic export, but for the whole selection under a fixed
        ' "Liquidacion-Cias-" prefix.
        Dim fichero As String = Directorio & "\Liquidacion-Cias-" & Now.ToString("yyyyMMddhhmmss") & ".xlsx"
        Dim cont As Integer
        While IO.File.Exists(fichero)
            cont += 1
            fichero = Directorio & "\Liquidacion-Cias-" & Now.ToString("yyyyMMddhhmmss") & "-" & cont.ToString & ".xlsx"
        End While
        'pasamos a definir una clase con las columnas a exportar:
        'Número Recibo, Número de Póliza, Tomador, Fecha Efecto, Importe, Comisión y Líquido
        Dim recss As List(Of ReciboLiquidado) = recs.Select(Function(x) New ReciboLiquidado With
        {
        .NumeroRecibo = x.NumeroRecibo,
        .NumeroPoliza = x.NumeroPoliza,
        .Tomador = x.Tomador,
        .FechaEfecto = x.FechaEfecto,
        .Importe = x.TotalRecibo.Value,
        .Comisión = x.TotalComision.Value,
        .Líquido = x.LiquidoCia
        }).ToList

        Dim bytes As Byte() = tsWPF.Utilidades.Varias.IEnumerableAExcel(Of ReciboLiquidado)(recss)
        IO.File.WriteAllBytes(fichero, bytes)
    End Sub

    Private Sub biVerDirectorio_Click(sender As Object, e As RoutedEventArgs)
        Try
            ' Pushes the editor's current value into its binding source and then validates, so a
            ' value set in code reaches the bound data.
            Dim be As System.Windows.Data.BindingExpression = beDirectorioManual.GetBindingExpression(DevExpress.Xpf.Editors.ButtonEdit.EditValueProperty)
            If Not be Is Nothing Then
                be.UpdateSource()
            End If
            beDirectorioManual.DoValidate()
        Catch ex As Exception
            DXMessageBox.Show(ex.Message, "Error")
        End Try
    End Sub

    Private Sub beDirectorioManual_DefaultButtonClick(sender As Object, e As RoutedEventArgs)
        ' Uses the Windows Forms folder dialog; nothing changes unless the user confirms with OK.
        Dim f As New System.Windows.Forms.FolderBrowserDialog
        If f.ShowDialog = System.Windows.Forms.DialogResult.OK Then
            beDirectorioManual.EditValue = f.SelectedPath
            ' Makes the editor writable once a folder is chosen, then reuses the click handler to
            ' commit and validate the new path.
            CType(beDirectorioManual, DevExpress.Xpf.Editors.ButtonEdit).IsTextEditable = True
            tsWPF.tsUserControl.EstableceSoloLectura(beDirectorioManual, False)

            biVerDirectorio_Click(Nothing, Nothing)
        End If
    End Sub

    Private Sub ucLiquidacionCompania_OtrosParametrosEstablecido() Handles Me.OtrosParametrosEstablecido
        ' The mode is fixed by a substring test on OtrosParametros. Title, load setup and
        ' permissions read this flag, so it must be set before they run.
        _ListadoPendienteLiquidar = OtrosParametros.Contains("LIQPENCIA")
    End Sub
End Class
