' Lists receipts paid by bank that the bank has returned and that have not yet been posted, and on
' save turns the selected ones into accounting entries. Loading runs from EstableceDCPrincipal
' through ObtieneRecibosAsync to ObtieneRecibos, which fills the grid gc. The context bd, created
' in ObtieneBD, serves both the query and the posting. Saving is handled by the AntesGuardar
' handler: it cancels the standard save, writes one entry per return date with a debit and a
' credit line per company, stamps the receipts with that entry and reloads the list.
Imports tsWPF
Imports tsWPF.Comun
Imports tsl5
Imports tsl5.Extensiones
Imports DevExpress.Xpf.Bars
Imports bdGestionSeltefen.utilidades
Imports DevExpress.Xpf.Grid
Imports DevExpress.Xpf.Core
Imports System.Windows

Public Class ucAsiDevueltosBanco : Inherits tsUserControl
    ''' <summary>
    ''' Context created by ObtieneBD and Nothing until then; every query and write in this control
    ''' goes through it.
    ''' </summary>
    Dim bd As bdGestionSeltefen.gestionseltefenEntities
    Public Overrides ReadOnly Property idRegistroAplicacionActual As String
        Get
            Return "AsientoDevueltosBanco"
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
    Public Overrides Sub EstableceDataContextSecundarios(Optional Background As Boolean = False)
    End Sub
    Public Overrides Sub EstableceTitulo()
        docpanel.Caption = "Asiento Devueltos de Banco"
    End Sub
    Public Overrides Sub Cargado()
        Dim t As Type = GetType(bdGestionSeltefen.vf_recibosextendidos)
        ' Columns come from every property of vf_recibosextendidos, so the grid follows that
        ' view's shape.
        gc.AgregaTodosCampos(t, False, True)
        HabilitarRefresco = True
        ' Registers gc as the selection grid; the rows picked there are the ones AntesGuardar
        ' reads through ElementosSeleccionados.
        GridSeleccion = gc

        ContenedorAplicacion.btSeleccionar.IsChecked = True
        ContenedorAplicacion.btGuardar.IsVisible = True
    End Sub
    Public Overrides Function EstableceDCPrincipal(Optional Background As Boolean = False, Optional FuerzaNuevo As Boolean = False, Optional Refrescar As Boolean = False) As EstadosAplicacion
        Try
            ObtieneRecibosAsync(Background)
        Catch ex As Exception
            If DXSplashScreen.IsActive Then DXSplashScreen.Close()
            DXMessageBox.Show(ex.Message, "Error")
        End Try

        Return EstadosAplicacion.Todos
    End Function
    Public Overrides Function ObtieneBD()
        bd = bdGestionSeltefen.gestionseltefenEntities.NuevoContexto(False, False, True, Nothing, True, Nothing)
        Return bd
    End Function
    Public Overrides Function ObtienePermisos() As Permisos
        ' Permissions come from the accounting area, then creating and deleting are switched off,
        ' leaving posting of existing receipts as the screen's only write.
        Dim p = bdGestionSeltefen.Utilidades.ObtienePermisos(bd, "AP.CONTABILIDAD", dsc.idUsuario)
        p.Eliminar = False
        p.Nuevos = False
        Return p
    End Function
    Public Sub New()
        Me.InitializeComponent()
    End Sub
    ''' <summary>
    ''' Opens the related record when a link cell is used: the receipt for codigorecibo, the policy
    ''' for numeropoliza, matched on the lower-cased field name. Other columns do nothing.
    ''' </summary>
    Private Sub ap_Enlazar(Celda As EditGridCellData, Defecto As Boolean) Handles Me.Enlazar
        Dim row As bdGestionSeltefen.vf_recibosextendidos = gc.CurrentItem
        Select Case CType(Celda, GridColumnData).Column.FieldName.ToLower
            Case "codigorecibo"
                Dim id As Integer = row.idRecibo
                Dim x As New GestionSeltefen.ucRecibo(Nothing, Nothing, Nothing)
                AbrirAp(New ucRecibo(id, Nothing, Nothing), "")
            Case "numeropoliza"
                Dim id As Integer = row.idPoliza
                AbrirAp(New ucPolizaSG(id, Nothing, Nothing), "")
        End Select
    End Sub
    ''' <summary>
    ''' Loads the pending returned receipts. In foreground mode the first failure is rethrown,
    ''' wrapped. In background mode failures are retried, and since the counter is checked after
    ''' incrementing, the fourth failure throws, giving at most four attempts.
    ''' </summary>
    Function ObtieneRecibos(ByRef Background As Boolean) As List(Of bdGestionSeltefen.vf_recibosextendidos)
        Dim reintentos As Integer
        Dim q As IQueryable(Of bdGestionSeltefen.vf_recibosextendidos) = Nothing

        While True
            Try
                ' Id of the bank payment type, looked up by code; First throws if the code is
                ' missing, which counts as a failure for the retry logic.
                Dim idTipoPagoBanco = (From x In bd.enumeraciones Where x.Codigo = "TIPP.BA").First.idEnumeracion
                ' Pending means: has a bank return date, has neither an entry date nor an entry
                ' id, and was paid by bank. AntesGuardar sets both entry fields, which removes a
                ' receipt from this set.
                q = From x In bd.vf_recibosextendidos Where x.FechaDevolucionBanco.HasValue And x.FechaAsientoDevueltoBanco.HasValue = False And x.idAsientoDevueltoBanco.HasValue = False And x.idTipoPago = idTipoPagoBanco

                ' Sorting is done in memory after ToList, by company, then policy number, then
                ' policyholder.
                Return q.ToList.OrderBy(Function(x) x.Compania).ThenBy(Function(x) x.NumeroPoliza).ThenBy(Function(x) x.Tomador).ToList
            Catch ex As Exception
                reintentos += 1
                If Background = False Then
                    Throw New Exception(ex.Message, ex)
                Else
                    If reintentos > 3 Then Throw New Exception(ex.Message, ex) Else Continue While
                End If
            End Try

            Exit While
        End While


    End Function
    Private Sub ucAsiDevueltosBanco_AntesGuardar(sender As Object, e As ItemClickEventArgs, ByRef Cancelar As Boolean, ByRef MensajesError As Hashtable, Optional EliminacionManual As Integer = 0) Handles Me.AntesGuardar
        Try
            ' Set first so the standard save never runs, whatever happens below; this handler does
            ' its own writing.
            Cancelar = True
            If gc.ItemsSource Is Nothing Then
                DXMessageBox.Show("No se ha seleccionado ningún recibo", "Atención")
            Else
                ' Only the rows selected in gc are posted, not everything listed.
                Dim lst As List(Of bdGestionSeltefen.vf_recibosextendidos) = (From x As bdGestionSeltefen.vf_recibosextendidos In gc.ElementosSeleccionados).ToList
                If lst.Count = 0 Then
                    DXMessageBox.Show("No se ha seleccionado ningún recibo", "Atención")
                Else
                    ' One group per return date, and each group becomes one entry. Groups are
                    ' ordered by the CodigoCia of their first receipt.
                    Dim lstfe = lst.GroupBy(Function(x) x.FechaDevolucionBanco).OrderBy(Function(x) x.First.CodigoCia).ToList
                    Dim lstFechas = lstfe.Select(Function(x) x.First.FechaDevolucionBanco.Value).ToList
                    Dim ok As Boolean = True
                    ' Every date is checked before anything is written. A date with no open fiscal
                    ' year (date inside its range, no closing date) shows one message and blocks
                    ' the whole post.
                    For Each fe In lstFechas
                        Dim EjercicioActivo = (From x In bd.ejercicioscontables Where x.FechaInicio <= fe And x.FechaFin >= fe And x.FechaCierre.HasValue = False).FirstOrDefault
                        If EjercicioActivo Is Nothing Then
                            DXMessageBox.Show("No existe ningún ejercicio contable abierto para la fecha " & fe.ToString, "Atención")
                            ok = False
                        End If
                    Next
                    If ok Then
                        If DXSplashScreen.IsActive = False Then
                            DXSplashScreen.Show(Of SplashScreenJalberen)(WindowStartupLocation.CenterScreen)
                        End If
                        DXSplashScreen.SetState("Generando Asiento de Devueltos de Banco ...")
                        Dim Ahora = AhoraMysql(bd)
                        For Each fe In lstfe   'Contabilizamos los recibos  
                            Dim FechaDevolucion As Date = fe.First.FechaDevolucionBanco.Value
                            Dim Ejerciciodecontabilizacion = (From x In bd.ejercicioscontables Where x.FechaInicio <= FechaDevolucion And x.FechaFin >= FechaDevolucion And x.FechaCierre.HasValue = False).FirstOrDefault
                            ' ValorAlfabetico2 of this enumeration holds the bank account number
                            ' used for every credit line.
                            Dim Enum_IBANR = (From x In bd.enumeraciones Where x.Codigo = "DATEMP.IBANR").First
                            Dim cl As IOrderedEnumerable(Of IGrouping(Of String, bdGestionSeltefen.vf_recibosextendidos)) = fe.GroupBy(Function(x) x.CodigoCia).OrderBy(Function(x) x.First.CodigoCia)
                            Dim CuentasPendienteCobro As List(Of bdGestionSeltefen.cuentas) = (From x In Ejerciciodecontabilizacion.cuentas Where x.NumeroCuenta.StartsWith("4400") Or x.NumeroCuenta = Enum_IBANR.ValorAlfabetico2 And x.idEjercicio = Ejerciciodecontabilizacion.idEjercicio).ToList
                            For Each grupoCia In cl
                                ' The receivable account per company is 4400 followed by its code;
                                ' for example, code 012 gives 4400012. Missing accounts are
                                ' created with a RBOS A COBRAR description.
                                Dim NumeroCuenta_PendienteCobro As String = "4400" & grupoCia.First.CodigoCia
                                If CuentasPendienteCobro.Any(Function(x) x.NumeroCuenta = NumeroCuenta_PendienteCobro) = False Then
                                    bdGestionSeltefen.cuentas.CreaCuenta(bd, Ejerciciodecontabilizacion.idEjercicio, NumeroCuenta_PendienteCobro, "RBOS A COBRAR " & grupoCia.First.Compania, "")
                                End If
                            Next
                            ' Re-read from bd.cuentas for this year so the lookups by number below
                            ' see the accounts as they stand after the creation loop.
                            CuentasPendienteCobro = (From x In bd.cuentas Where x.idEjercicio = Ejerciciodecontabilizacion.idEjercicio And (x.NumeroCuenta.StartsWith("4400") Or x.NumeroCuenta = Enum_IBANR.ValorAlfabetico2)).ToList
                            Dim idTipoPagoBanco = (From x In bd.enumeraciones Where x.Codigo = "TIPP.BA").First.idEnumeracion
                            Dim En_NumGen = (From x In bd.enumeraciones Where x.Codigo = "CONT.NUMGEN").First

                            Dim Conceptos = (From xx In bd.conceptosapuntes).ToList
                            ' Counter bumped once per date. Its new value becomes the
                            ' NumeroDocumento of every line of this entry and the NumeroGeneracion
                            ' matched by the UPDATE at the end.
                            En_NumGen.ValorNumerico1 += 1
                            ' Tracked receipt rows matching the pending filter, so most receipts
                            ' can be stamped without a query each; the fallback below covers any
                            ' not found here.
                            Dim lstr = (From x In bd.recibos Where x.FechaDevolucionBanco.HasValue And x.FechaAsientoDevueltoBanco.HasValue = False And x.idAsientoDevueltoBanco.HasValue = False And x.idTipoPago = idTipoPagoBanco).ToList
                            Dim asien As New bdGestionSeltefen.asientos
                            bd.asientos.AddObject(asien)
                            With asien
                                .Fecha = fe.First.FechaDevolucionBanco.Value
                                .idEjercicio = Ejerciciodecontabilizacion.idEjercicio
                                .Tipo = bdGestionSeltefen.enumeraciones.TS_SG_ASIENTOS_TIPO.devueltosBanco
                                .FechaIntroduccion = Now
                                .idUsuario = dsc.idUsuario
                            End With
                            ' Each company adds a balanced pair: its 4400 account is debited and
                            ' the bank account credited with the same rounded total. For example,
                            ' receipts of 120.50 and 79.50 give 200.00 on both lines.
                            For Each grupoCia In cl
                                Dim ApunteDebe As New bdGestionSeltefen.apuntes
                                With ApunteDebe
                                    .asientos = asien
                                    Dim NumeroCuenta_PendienteCobro As String = "4400" & grupoCia.First.CodigoCia
                                    .idCuenta = (From x In CuentasPendienteCobro Where x.NumeroCuenta = NumeroCuenta_PendienteCobro).First.idCuenta
                                    ' TotalRecibo.Value throws for a receipt with no total, which
                                    ' sends the whole handler to its Catch.
                                    .Debe = Math.Round(grupoCia.Sum(Function(x) x.TotalRecibo.Value), 2, MidpointRounding.AwayFromZero)
                                    .Haber = 0
                                    .Concepto = ("DEVUELTO BANCO " & grupoCia.First.Compania).Acortar(200)
                                    .idConcepto = (From x In Conceptos Where x.Codigo = "006").First.idConcepto
                                    .NumeroDocumento = En_NumGen.ValorNumerico1.ToString
                                End With
                                asien.apuntes.Add(ApunteDebe)

                                Dim ApunteHaber As New bdGestionSeltefen.apuntes
                                With ApunteHaber
                                    .asientos = asien
                                    Dim NumeroCuenta_Banco As String = Enum_IBANR.ValorAlfabetico2
                                    .idCuenta = (From x In CuentasPendienteCobro Where x.NumeroCuenta = NumeroCuenta_Banco).First.idCuenta
                                    .Haber = Math.Round(grupoCia.Sum(Function(x) x.TotalRecibo.Value), 2, MidpointRounding.AwayFromZero)
                                    .Debe = 0
                                    .Concepto = ("DEVUELTO BANCO " & grupoCia.First.Compania).Acortar(200)
                                    .idConcepto = (From x In Conceptos Where x.Codigo = "006").First.idConcepto
                                    .NumeroDocumento = En_NumGen.ValorNumerico1.ToString
                                End With
                                asien.apuntes.Add(ApunteHaber)
                                ' Recomputed after each company, so it ends as the sum of all
                                ' debits: companies of 200.00 and 30.00 leave Importe at 230.00.
                                asien.Importe = asien.apuntes.Sum(Function(x) x.Debe)
                                ' Saving here, before the receipts are stamped, stores the entry
                                ' so its idAsiento can be copied onto them below.
                                bd.SaveChanges()
                                For Each r In grupoCia
                                    Dim xr = lstr.FirstOrDefault(Function(x) x.idRecibo = r.idRecibo)
                                    If xr Is Nothing Then
                                        xr = (From x In bd.recibos Where x.idRecibo = r.idRecibo).First
                                    End If
                                    ' Setting both fields is what takes the receipt out of the
                                    ' pending query.
                                    xr.FechaAsientoDevueltoBanco = asien.Fecha
                                    xr.idAsientoDevueltoBanco = asien.idAsiento
                                Next
                            Next
                            bd.SaveChanges()
                            ' Sets a creation date on the registrosactualizados rows of this
                            ' generation number that still have none. ExecuteStoreCommand passes
                            ' {0} as a parameter.
                            bd.ExecuteStoreCommand("UPDATE registrosactualizados  SET FechaCreacion=Now() where FechaCreacion Is null and NumeroGeneracion={0};", En_NumGen.ValorNumerico1)
                        Next
                    End If
                End If
            End If

            ' The reload runs in every case, including when nothing was posted, so the grid drops
            ' the receipts just posted.
            EstableceDCPrincipal(Refrescar:=True)

            If DXSplashScreen.IsActive = True Then DXSplashScreen.Close()
        Catch ex As Exception
            If DXSplashScreen.IsActive = True Then DXSplashScreen.Close()
            ' Each date is saved separately, so an error here leaves the dates processed before it
            ' already posted.
            ErrorNoControladoAp(Me, ex)
            DXMessageBox.Show(ex.Message, "Error")
        End Try

    End Sub
    ''' <summary>
    ''' Async Sub, so callers cannot await it and its errors never reach them; they are shown here
    ''' instead. Background mode disables the container and runs the query on a thread-pool task.
    ''' Foreground mode shows the splash and queries on the calling thread.
    ''' </summary>
    Public Async Sub ObtieneRecibosAsync(Background As Boolean)
        Dim Err As Exception = Nothing
        Try
            Dim Resultado As New List(Of bdGestionSeltefen.vf_recibosextendidos)
            If Background Then

                ContenedorAplicacion.IsEnabled = False
                Await Task.Run(Sub()
                                   Resultado = ObtieneRecibos(Background)
                               End Sub)
            Else
                If DXSplashScreen.IsActive = False Then
                    DXSplashScreen.Show(Of SplashScreenJalberen)(WindowStartupLocation.CenterScreen)
                End If
                DXSplashScreen.SetState("Buscando Recibos ...")
                Resultado = ObtieneRecibos(Background)
            End If

            ' After the Await, execution resumes on the calling context, so when started from the
            ' UI thread the grid and DataContext are set there.
            gc.ItemsSource = Resultado
            Me.DataContext = Resultado
        Catch ex As Exception
            Err = ex
            If DXSplashScreen.IsActive Then DXSplashScreen.Close()
            DXMessageBox.Show(Err.Message, "Error")
        Finally
            ' Re-enables the container and closes any splash whether the load worked or failed.
            ContenedorAplicacion.IsEnabled = True
            If DXSplashScreen.IsActive Then DXSplashScreen.Close()
        End Try

    End Sub

End Class
