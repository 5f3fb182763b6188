' Lets the user pick bank-paid receipts that are still open and not yet in a remittance, then
' turns the selection into a SEPA direct-debit XML file and the matching remittance, journal entry
' and receipt updates. Loading runs from EstableceDCPrincipal or the search button through
' ObtieneRecibosAsync into ObtieneRecibos, which fills grid gc. Saving is taken over by the
' AntesGuardar handler, which always cancels the base save. It validates the selection, fiscal
' year, mandate dates and per-company data, writes the file with GeneraSEPA, then stores remesas,
' asientos, apuntes and ficheros rows. All of this goes through the shared context bd, which
' ObtieneBD must set before any query runs.
Imports bdGestionSeltefen
Imports tsl5
Imports tsl5.Extensiones
Imports System.Data.Objects
Imports System.Windows
Imports tsWPF
Imports DevExpress.Xpf.Core


Partial Public Class ucRemesaRecibos
    Inherits tsUserControl
    ''' <summary>
    ''' Shared entity context for every query and save in this control. It is replaced each time
    ''' ObtieneBD runs.
    ''' </summary>
    Dim bd As gestionseltefenEntities

    Public Overrides ReadOnly Property idRegistroAplicacionActual As String
        Get
            Return "RemesaRecibos"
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
        docpanel.Caption = "Remesa de Recibos"
    End Sub
    ''' <summary>
    ''' Both date editors start at today. The first search therefore limits FechaEfecto to today,
    ''' and the remittance date also defaults to today. Grid columns are generated from the
    ''' vf_recibosextendidos properties. Selection mode is switched on and the Save button is shown
    ''' because saving is what triggers the remittance in AntesGuardar.
    ''' </summary>
    Public Overrides Sub Cargado()
        teFechaFin.EditValue = Today
        teFechaRemesa.EditValue = Today

        Dim t As Type = GetType(vf_recibosextendidos)
        AgregaTodosCampos(gc, t, False, True)
        HabilitarRefresco = True
        GridSeleccion = gc
        Me.ContenedorAplicacion.btSeleccionar.IsChecked = True
        ContenedorAplicacion.btGuardar.IsVisible = True
    End Sub
    ''' <summary>
    ''' Loads data only when a refresh is asked for, or on a background call once the grid already
    ''' has a source. An initial background call with an empty grid loads nothing, so the first fill
    ''' comes from the search button. The result is always Edicion, even after an error.
    ''' ObtieneRecibosAsync reports its own errors, so this Catch only sees exceptions raised before
    ''' its first Await.
    ''' </summary>
    Public Overrides Function EstableceDCPrincipal(Optional Background As Boolean = False, Optional FuerzaNuevo As Boolean = False, Optional Refrescar As Boolean = False) As Comun.EstadosAplicacion

        Try
            If (Background AndAlso gc.ItemsSource IsNot Nothing) Or Refrescar Then

                ObtieneRecibosAsync(bd, Background)
            End If
        Catch ex As Exception

            If DXSplashScreen.IsActive Then DXSplashScreen.Close()
            DXMessageBox.Show(ex.Message, "Error")
        End Try
        Return Comun.EstadosAplicacion.Edicion

    End Function
    Public Overrides Function ObtieneBD() As Object
        ' Stores the new context in bd as well as returning it, because every other member reads
        ' the field.
        bd = gestionseltefenEntities.NuevoContexto(False, False, True, Nothing, True, Nothing)
        Return bd
    End Function
    ''' <summary>
    ''' Starts from the stored AP.CONTABILIDAD permissions for the current user, then always turns
    ''' off deleting and creating, whatever is stored. Needs bd to be set first.
    ''' </summary>
    Public Overrides Function ObtienePermisos() As tsWPF.Permisos
        Dim p As tsWPF.Permisos
        p = bdGestionSeltefen.Utilidades.ObtienePermisos(bd, "AP.CONTABILIDAD", bdGestionSeltefen.Utilidades.dsc.idUsuario)
        p.Eliminar = False
        p.Nuevos = False
        Return p
    End Function
    Public Sub New()

        ' Llamada necesaria para el diseñador.
        InitializeComponent()

        ' Añada cualquier inicialización después de la llamada a InitializeComponent().

    End Sub
    ''' <summary>
    ''' Handles link clicks on grid cells. The field name is compared in lower case, so
    ''' "CodigoRecibo" matches "codigorecibo". The row is taken from gc.CurrentItem, and the receipt
    ''' or policy screen is opened for its id. Clicks on other columns do nothing.
    ''' </summary>
    Private Sub ap_Enlazar(Celda As DevExpress.Xpf.Grid.EditGridCellData, Defecto As Boolean) Handles MyBase.Enlazar
        Dim row = CType(gc.CurrentItem, vf_recibosextendidos)
        Select Case Celda.Column.FieldName.ToLower

            Case "codigorecibo"
                Dim r = row.idRecibo
                Dim ap As New ucRecibo(Nothing, Nothing, Nothing)
                FuncionesDinamicas.AbrirAp(New ucRecibo(r, Nothing, Nothing), "")
            Case "numeropoliza"
                Dim r = row.idPoliza
                FuncionesDinamicas.AbrirAp(New ucPolizaSG(r, Nothing, Nothing), "")
        End Select

    End Sub
    ''' <summary>
    ''' Picks the receipts that can be remitted: payment type equal to the TIPP.BA enumeration,
    ''' invoiced, not cancelled, unpaid, not yet remitted, and with a total above zero. When
    ''' FechaFin is given, FechaEfecto must be on or before it, so a receipt whose FechaEfecto
    ''' equals FechaFin is included. Filtering runs in the database; sorting by company, policy
    ''' number and policyholder happens in memory after ToList.
    ''' </summary>
    Public Function ObtieneRecibos(ByRef DataContext As Object, ByRef Background As Boolean, FechaFin As Date?) As List(Of vf_recibosextendidos)

        Dim Consulta As IQueryable(Of vf_recibosextendidos) = Nothing
        ' A failed query is retried. After the fourth failure the exception is passed to the caller.
        Dim Intentos As Integer = 0
        While (True)
            Try
                ' First throws if the enumeration row is missing, and that counts as one failed
                ' attempt of the retry loop.
                Dim idTipoPagoBanco = (From x In bd.enumeraciones Where x.Codigo = "TIPP.BA").First.idEnumeracion

                Consulta = From x In bd.vf_recibosextendidos Where x.idTipoPago = idTipoPagoBanco And x.FechaFacturacion IsNot Nothing And x.FechaBaja Is Nothing And x.FechaPago Is Nothing And x.idRemesa Is Nothing And x.TotalRecibo > 0
                If FechaFin IsNot Nothing Then Consulta = From x In Consulta Where x.FechaEfecto <= FechaFin
                Return (From x In Consulta.ToList Order By x.Compania, x.NumeroPoliza, x.Tomador).ToList
            Catch ex As Exception
                Intentos += 1
                If Intentos > 3 Then
                    Throw
                End If
            End Try
        End While
        Return Consulta
    End Function
    ''' <summary>
    ''' The search button always runs the query in the foreground, behind the splash screen.
    ''' </summary>
    Private Sub BtBuscar_Click(sender As Object, e As RoutedEventArgs)
        ObtieneRecibosAsync(bd, False)
    End Sub

    Private Sub ucRemesaRecibos_AntesGuardar(sender As Object, e As DevExpress.Xpf.Bars.ItemClickEventArgs, ByRef Cancelar As Boolean, ByRef MensajesError As Hashtable, EliminacionManual As Integer) Handles Me.AntesGuardar
        Try

            ' Set before any check so the base save never runs. Every Exit Sub below, and a
            ' successful remittance, leave it cancelled.
            Cancelar = True

            If gc.ItemsSource Is Nothing Then
                DXMessageBox.Show("No se ha seleccionado ningún recibo", "Atención")
                Exit Sub
            End If
            ' Only the rows ticked in the grid are used, cast to vf_recibosextendidos.
            Dim lr = (From x As vf_recibosextendidos In Me.gc.ElementosSeleccionados).ToList
            If lr.Count = 0 Then

                DXMessageBox.Show("No se ha seleccionado ningún recibo", "Atención")
                Exit Sub
            End If
            ' A single selected receipt with IBANCorrecto False blocks the whole remittance.
            If lr.Any(Function(x) x.IBANCorrecto = False) Then
                DXMessageBox.Show("Ha seleccionado algún recibo cuya cuenta de cargo es incorrecta", "Atención")
                Exit Sub
            End If
            ' The fiscal year is chosen by the database server's current date, with both ends
            ' inclusive and no closing date set, not by the remittance date.
            Dim FechaActual = bbdd.AhoraMysql(bd).Date
            Dim ej = (From x In bd.ejercicioscontables Where FechaActual >= x.FechaInicio And FechaActual <= x.FechaFin And x.FechaCierre Is Nothing).FirstOrDefault

            If ej Is Nothing Then

                DXMessageBox.Show("No existe ningún ejercicio contable abierto para la fecha " & FechaActual.ToString, "Atención")
                Exit Sub
            End If
            If teFechaRemesa.EditValue Is Nothing Then
                DXMessageBox.Show("Indique la fecha de remesa antes", "Atención")
                Exit Sub
            End If
            Dim idtiprem = (From x In bd.enumeraciones Where x.Codigo = "TIPREM.BA").First.idEnumeracion
            ' The remittance date from teFechaRemesa is held in FechaMandato. Any selected receipt
            ' whose mandate date is later is listed by code and blocks the process. In a VB query
            ' a null FechaMandato makes the comparison Nothing, which Where treats as false, so
            ' that receipt is not listed.
            Dim FechaMandato = CDate(teFechaRemesa.EditValue)

            Dim CodigosRecibos = (From x As vf_recibosextendidos In lr Where x.FechaMandato > FechaMandato).Select(Function(x) x.CodigoRecibo).ToList
            If CodigosRecibos.Count > 0 Then
                DXMessageBox.Show("Los siguientes recibos tienen una fecha de mandato superior a la de la remesa: " & String.Join(" ", CodigosRecibos), "Atención")
                Exit Sub
            End If

            ' One group per company code, in code order. Agrupados is deferred, so each For Each
            ' below regroups lr and gets the same groups.
            Dim Agrupados = lr.GroupBy(Function(x) x.CodigoCia).OrderBy(Function(x) x.First.CodigoCia)

            Dim ErrorLimite As String = ""
            For Each Cia In Agrupados
                Dim CodigoCia = Cia.First.CodigoCia
                Dim Compania = (From x In bd.companias Where x.Codigo = CodigoCia).First

                ' The limit is checked only when LimiteRemesa is above zero. It adds the selected
                ' totals to the totals already remitted for this company with type TIPREM.BA and a
                ' remittance Fecha on or after the first day of the remittance date's month.
                ' Example: limit 10,000, selected 4,000 and already remitted 7,000 give 11,000, so
                ' the company is reported as over by 1,000.00.
                If (Compania.LimiteRemesa > 0) Then
                    Dim Suma = Cia.Sum(Function(x) x.TotalRecibo.Value)
                    Dim FechaInicioMes As Date = New Date(FechaMandato.Year, FechaMandato.Month, 1)
                    Dim idRecibos = (From x In bd.recibos Where x.polizassg.idCompania = Compania.idCompania AndAlso (x.idRemesa.HasValue AndAlso x.remesas.Fecha.Value >= FechaInicioMes AndAlso x.remesas.idTipo.Value = idtiprem))
                    Dim RecibosI = (From x In idRecibos Select x.TotalRecibo).ToList
                    Dim Suma2 = RecibosI.Sum(Function(x) x.Value)

                    If Suma + Suma2 > Compania.LimiteRemesa Then
                        ' The excess is rounded to cents with midpoint away from zero and shown in
                        ' the current culture's currency format.
                        Dim Sobrepasado = Math.Round(Suma + Suma2 - Compania.LimiteRemesa, 2, MidpointRounding.AwayFromZero)
                        ErrorLimite = ErrorLimite & Compania.Nombre & " (Sobrepasado en " & Sobrepasado.ToString("c2") & ")" & vbCrLf
                    End If
                End If

                ' An invalid CIF, or a Sufijo that is not exactly three characters, is also added
                ' to the error text and blocks the remittance.
                If Not StringExtensions.EsCIFValido(Compania.CIF) Then
                    ErrorLimite = ErrorLimite & Compania.Nombre & " (Cif incorrecto " & Compania.CIF & ")"
                End If
                If Compania.Sufijo.Length <> 3 Then
                    ErrorLimite = ErrorLimite & Compania.Nombre & " (Sufijo incorrecto " & Compania.Sufijo & ")"
                End If
            Next

            ' If any company has an error, nothing is written: no file and no database change.
            If ErrorLimite <> "" Then
                DXMessageBox.Show("Atención, No se puede generar las remesas ya que las siguientes compañías sobrepasan el límite de remesa asignado o contienen datos incorrectos:" & vbCrLf & ErrorLimite, "Atención")
            Else
                ' The default file name is built from the remittance date, for example
                ' Remesa-yyyyMMdd.xml. If the dialog is cancelled, nothing happens.
                Dim fic = New Microsoft.Win32.SaveFileDialog With {.FileName = "Remesa-" & FechaMandato.ToString("yyyyMMdd") & ".xml"}

                If fic.ShowDialog Then

                    If DXSplashScreen.IsActive = False Then DXSplashScreen.Show(Of SplashScreenJalberen)()
                    DXSplashScreen.SetState("Remesando Recibos ...")

                    Dim RecibosAgrupados = Agrupados.ToList
                    ' The file is written before any database change, then read back at the end so
                    ' the stored bytes are exactly what was written.
                    GeneraSEPA(RecibosAgrupados, fic.FileName, FechaMandato)

                    ' From the DATEMP.IBANR enumeration, ValorAlfabetico1 is the IBAN written to
                    ' the file and to the remittance, and ValorAlfabetico2 is the account number
                    ' of the debit entry.
                    Dim IBANR = (From x In bd.enumeraciones Where x.Codigo = "DATEMP.IBANR").First
                    Dim lCuentas = (From x In ej.cuentas Where x.NumeroCuenta.StartsWith("4400") Or x.NumeroCuenta.StartsWith("4190") Or x.NumeroCuenta.StartsWith("7050") Or x.NumeroCuenta = IBANR.ValorAlfabetico2).ToList

                    ' For each company, makes sure accounts 4400, 7050 and 4190 followed by the
                    ' company code exist in the fiscal year, creating any that are missing.
                    ' Example: code 012 needs 4400012, 7050012 and 4190012.
                    For Each Cia In Agrupados
                        Dim Cuenta4400 = "4400" & Cia.First.CodigoCia
                        If Not lCuentas.Any(Function(x) x.NumeroCuenta = Cuenta4400) Then bdGestionSeltefen.cuentas.CreaCuenta(bd, ej.idEjercicio, Cuenta4400, "RBOS A COBRAR " & Cia.First.Compania, "")
                        Dim Cuenta7050 = "7050" & Cia.First.CodigoCia
                        If Not lCuentas.Any(Function(x) x.NumeroCuenta = Cuenta7050) Then bdGestionSeltefen.cuentas.CreaCuenta(bd, ej.idEjercicio, Cuenta7050, "COMISIONES " & Cia.First.Compania, "")
                        Dim Cuenta4190 = "4190" & Cia.First.CodigoCia
                        If Not lCuentas.Any(Function(x) x.NumeroCuenta = Cuenta4190) Then bdGestionSeltefen.cuentas.CreaCuenta(bd, ej.idEjercicio, Cuenta4190, Cia.First.Compania, "")
                    Next

                    ' Queried again so the entries below can find accounts created just above.
                    ' lCuentas.First throws if one is still missing.
                    lCuentas = (From x In bd.cuentas Where x.idEjercicio = ej.idEjercicio And (x.NumeroCuenta.StartsWith("4400") Or x.NumeroCuenta.StartsWith("7050") Or x.NumeroCuenta.StartsWith("4190") Or x.NumeroCuenta = IBANR.ValorAlfabetico2)).ToList

                    Dim idTipoPagoBanco = (From x In bd.enumeraciones Where x.Codigo = "TIPP.BA").First.idEnumeracion
                    Dim idSituacionRemesado = (From x In bd.enumeraciones Where x.Codigo = "SITR.RE").First.idEnumeracion

                    ' The CONT.NUMGEN counter goes up by one and is saved with the first
                    ' SaveChanges. Its new value is used at the end to stamp registrosactualizados
                    ' rows.
                    Dim Enumeracion = (From x In bd.enumeraciones Where x.Codigo = "CONT.NUMGEN").First
                    Dim Conceptos = bd.conceptosapuntes.ToList
                    Enumeracion.ValorNumerico1 += 1


                    ' The remittance is saved straight away so idRemesa exists before it is used
                    ' as the document number and stored on the receipts.
                    Dim [rem] As New remesas
                    With [rem]

                        .IBAN = IBANR.ValorAlfabetico1
                        .FechaCreacion = Now
                        .Fecha = FechaActual


                        .idTipo = idtiprem
                    End With
                    bd.remesas.AddObject([rem])
                    bd.SaveChanges()

                    ' The same filters as the view, run on the base recibos table, so the receipts
                    ' loaded here are tracked entities that can be updated. Current teFechaFin is
                    ' applied again.
                    Dim ConsultaRecibos = (From x In bd.recibos Where x.idTipoPago = idTipoPagoBanco And x.FechaFacturacion IsNot Nothing And x.FechaBaja Is Nothing And x.FechaPago Is Nothing And x.idRemesa Is Nothing And x.TotalRecibo > 0)
                    If teFechaFin.EditValue IsNot Nothing Then
                        Dim FechaLimite = CDate(teFechaFin.EditValue)
                        ConsultaRecibos = (From x In ConsultaRecibos Where x.FechaEfecto <= FechaLimite)
                    End If

                    Dim lRecibos = ConsultaRecibos.ToList

                    ' One journal entry holds the whole remittance, with two lines per company.
                    Dim asiento As New asientos
                    bd.asientos.AddObject(asiento)

                    With asiento
                        .Fecha = Now
                        .idEjercicio = ej.idEjercicio
                        .Tipo = tiposasientos.Normal
                        .FechaIntroduccion = Now
                        .idUsuario = bdGestionSeltefen.Utilidades.dsc.idUsuario
                    End With

                    ' Per company, the bank account is debited and 4400 plus the code is credited
                    ' with the same rounded total, concept code 005 and the remittance id as
                    ' document number. Example: totals 100.005 and 50 add to 150.005, which rounds
                    ' away from zero to 150.01.
                    For Each Cia In Agrupados
                        Dim Apunte1 As New apuntes
                        With Apunte1
                            .asientos = asiento
                            .idCuenta = lCuentas.First(Function(x) x.NumeroCuenta = IBANR.ValorAlfabetico2).idCuenta
                            .Haber = 0
                            .Debe = Math.Round(Cia.Sum(Function(x) x.TotalRecibo.Value), 2, MidpointRounding.AwayFromZero)
                            .Concepto = Cia.First.Compania

                            .idConcepto = Conceptos.First(Function(x) x.Codigo = "005").idConcepto
                            .NumeroDocumento = [rem].idRemesa.ToString
                        End With
                        asiento.apuntes.Add(Apunte1)
                        Dim Apunte2 As New apuntes
                        With Apunte2
                            .asientos = asiento
                            .idCuenta = lCuentas.First(Function(x) x.NumeroCuenta = "4400" & Cia.First.CodigoCia).idCuenta
                            .Haber = Math.Round(Cia.Sum(Function(x) x.TotalRecibo.Value), 2, MidpointRounding.AwayFromZero)
                            .Debe = 0
                            .Concepto = Cia.First.Compania
                            .idConcepto = Conceptos.First(Function(x) x.Codigo = "005").idConcepto
                            .NumeroDocumento = [rem].idRemesa.ToString
                        End With
                        asiento.apuntes.Add(Apunte2)

                        ' Recomputed after each company as the sum of every debit so far, so after
                        ' the last company it equals the grand total.
                        asiento.Importe = asiento.apuntes.Sum(Function(x) x.Debe)
                        bd.SaveChanges()

                        Dim fEmision = bbdd.AhoraMysql(bd)
                        For Each rs In Cia
                            ' A selected receipt that is not in lRecibos, for example after
                            ' FechaFin changed since the search, is looked up directly. If it
                            ' still isn't found an exception is thrown. Because SaveChanges runs
                            ' per company, the remittance, the entry and earlier companies'
                            ' changes are already stored at that point.
                            Dim Recibo = (From x In lRecibos Where x.idRecibo = rs.idRecibo).FirstOrDefault
                            If Recibo Is Nothing Then
                                Recibo = (From x In bd.recibos Where x.idRecibo = rs.idRecibo).FirstOrDefault
                            End If
                            If Recibo Is Nothing Then Throw New Exception("No existe el recibo con id " & rs.idRecibo)
                            Recibo.idRemesa = [rem].idRemesa
                            Recibo.idSituacion = idSituacionRemesado
                        Next

                        bd.SaveChanges()



                    Next

                    ' The grid is cleared so remitted receipts cannot be picked again until a new
                    ' search.
                    gc.ItemsSource = Nothing
                    ' The file's bytes are read back from disk and stored with its name cut to 100
                    ' characters. The remittance is then linked to its entry and file.
                    Dim Fich As New ficheros
                    With Fich
                        .Descripcion = "REMESA RECIBOS SEG. GENERALES " & FechaMandato.ToString("dd/MM/yyyy")
                        .idTipo = (From X In bd.enumeraciones Where X.Codigo = "TIPFIC.REMRSG").First.idEnumeracion
                        .NombreFichero = StringExtensions.Acortar(IO.Path.GetFileName(fic.FileName), 100)
                        .Fichero = IO.File.ReadAllBytes(fic.FileName)
                        .Fecha = Now
                    End With
                    bd.ficheros.AddObject(Fich)
                    [rem].asientos = asiento
                    [rem].ficheros = Fich
                    bd.SaveChanges()
                    ' {0} is filled as a parameter with the counter value incremented above.
                    bd.ExecuteStoreCommand("UPDATE registrosactualizados  SET FechaCreacion=Now() where FechaCreacion Is null and NumeroGeneracion={0};", Enumeracion.ValorNumerico1)
                    If DXSplashScreen.IsActive Then DXSplashScreen.Close()
                End If
            End If
        Catch ex As Exception
            If DXSplashScreen.IsActive Then DXSplashScreen.Close()
            FuncionesDinamicas.ErrorNoControladoAp(Me, ex)
            DXMessageBox.Show(ex.Message, "Error")

        End Try
    End Sub
    ''' <summary>
    ''' Builds one SEPA file description: presenter data from fixed values and the remittance IBAN,
    ''' one creditor per company group and one receipt record per selected receipt.
    ''' GeneraFichero19_14xml then writes it to Fichero. Any failure is rethrown with the same
    ''' message and the original as inner exception, so AntesGuardar shows it before any database
    ''' change.
    ''' </summary>
    Private Sub GeneraSEPA(RecibosAgrupados As List(Of IGrouping(Of String, vf_recibosextendidos)), Fichero As String, FechaRemesa As Date)

        Try
            Dim df = New tsl5.Bancos.SEPA.DatosFichero

            Dim dp = New tsl5.Bancos.SEPA.DatosPresentador
            Dim IBANR = (From x In bd.enumeraciones Where x.Codigo = "DATEMP.IBANR").First
            dp.Nombre = "SELTEFEN"
            dp.NIF = "A00000000"
            dp.Sufijo = "999"
            ' In a Spanish IBAN, characters 5 to 8 are the bank code and 9 to 12 the branch, after
            ' the country code and check digits.
            dp.EntidadReceptora = IBANR.ValorAlfabetico1.Substring(4, 4)
            dp.Oficina = IBANR.ValorAlfabetico1.ToString.Substring(8, 4)

            Dim lbancos = bd.bancos.ToList
            For Each Cia In RecibosAgrupados
                Dim CodigoCia = Cia.First.CodigoCia
                Dim Compania = (From x In bd.companias Where x.Codigo = CodigoCia).First
                Dim da As New tsl5.Bancos.SEPA.DatosAcreedor
                da.Nombre = Compania.Nombre
                da.NIF = Compania.CIF
                da.Sufijo = Compania.Sufijo
                da.CuentaAbono.IBAN = IBANR.ValorAlfabetico1
                ' The creditor BIC comes from bancos by the IBAN's bank code. It is left unset
                ' when there is no match or the BIC is null.
                Dim b = (From x In lbancos Where x.Codigo = da.CuentaAbono.EntidadBancariaEspaña).FirstOrDefault
                If (b IsNot Nothing) AndAlso (b.BIC IsNot Nothing) Then da.CuentaAbono.BIC = b.BIC
                da.CodigoPais = "ES"
                ' Address fields become empty strings when the company has no address or no
                ' municipality.
                da.CodigoPostal = If(Compania.direcciones Is Nothing, "", Compania.direcciones.CodigoPostal)
                da.Direccion = If(Compania.direcciones Is Nothing, "", Compania.direcciones.Direccion.NothingAVacio)
                da.Municipio = If(Compania.direcciones IsNot Nothing AndAlso Compania.direcciones.municipios IsNot Nothing, Compania.direcciones.municipios.Nombre, "")
                da.Provincia = If(Compania.direcciones IsNot Nothing AndAlso Compania.direcciones.municipios IsNot Nothing, Compania.direcciones.municipios.provincias.Nombre, "")


                da.FechaCobro = FechaRemesa
                da.Libre1 = ""
                da.Libre2 = ""
                For Each rec In Cia
                    Dim BICA = ""
                    ' The debtor BIC is looked up the same way from characters 5 to 8 of the
                    ' receipt IBAN, and stays empty when not found.
                    Dim ba = (From x In lbancos Where x.Codigo = rec.IBAN.Substring(4, 4)).FirstOrDefault
                    If (ba IsNot Nothing) AndAlso (ba.BIC IsNot Nothing) Then BICA = ba.BIC

                    Dim dr As New tsl5.Bancos.SEPA.DatosRecibo
                    dr.CodigoReferencia = rec.CodigoRecibo


                    ' A receipt without a mandate date uses a fixed default date. The mandate
                    ' reference is the policy number, " - " and that date as yyyyMMdd.
                    Dim FechaM As Date = If(rec.FechaMandato.HasValue, rec.FechaMandato.Value, New Date(2009, 10, 31))

                    dr.CodigoReferenciaMandato = rec.NumeroPoliza & " - " & FechaM.ToString("yyyyMMdd")
                    ' Trim covers only the text up to BienesAsegurados; the branch and the
                    ' remittance date are appended after it.
                    dr.Concepto = ("REC:" & rec.CodigoRecibo & " POL: " & rec.NumeroPoliza & " MAT:" & rec.Matricula.NothingAVacio & " COB: " & rec.FechaEfecto.ToString("dd/MM/yyyy") & " A " & rec.FechaVencimiento.ToString("dd/MM/yyyy") & rec.BienesAsegurados.NothingAVacio).Trim & " " & rec.Ramo & " EXPE: " & FechaRemesa.ToString("dd/MM/yyyy")
                    dr.Importe = rec.TotalRecibo
                    dr.CuentaAdeudo.IBAN = rec.IBAN
                    dr.NombreTitularDomiciliacion = rec.Tomador
                    dr.CategoriaProposito = tsl5.Bancos.CategoriaPropositoEnum.CBCT
                    dr.CodigoPaisDeudor = "ES"
                    dr.DireccionDeudor1 = ""
                    dr.DireccionDeudor2 = ""
                    dr.DireccionDeudor3 = ""
                    dr.FechaMandato = FechaM
                    ' Identification type "2" is used when CIFTomador is empty or starts with a
                    ' character from the listed set, otherwise "1". An empty or null CIFTomador
                    ' equals "" in VB, so Substring is never reached for it.
                    If (rec.CIFTomador = "") OrElse ("1234567890XxYyZzMmLlKk".Contains(rec.CIFTomador.Substring(0, 1))) Then

                        dr.TipoIdentificacionDeudor = "2"
                    Else
                        dr.TipoIdentificacionDeudor = "1"
                    End If
                    dr.IdentificacionDeudor = rec.CIFTomador

                    dr.IdentificacionDeudorEmisorCodigo = ""
                    dr.IdentificacionTitularDomiciliacion = ""
                    dr.IdentificacionTitularDomiciliacionEmisorCodigo = ""
                    dr.IdentificacionUltimoAcreedor = ""
                    dr.IdentificacionUltimoAcreedorEmisorCodigo = ""
                    dr.CuentaAdeudo.BIC = BICA
                    dr.Libre = ""
                    dr.Libre2 = ""
                    dr.NombreDeudor = rec.Tomador
                    dr.NombreUltimoAcreedor = ""
                    dr.PropositoAdeudo = "MSVC"
                    dr.TipoAdeudo = tsl5.Bancos.TiposAdeudosEnum.OOFF
                    dr.TipoIdentificacionUltimoAcreedor = ""
                    dr.TITitularDomiciliacion = ""
                    da.DatosRecibo.Add(dr)

                Next
                df.Acreedores.Add(da)
            Next
            df.Presentador = dp
            df.FechaCargo = FechaRemesa
            df.FechaSoporte = Now
            ' The reference is "RS" followed by the SEPA-format timestamp of now.
            df.ReferenciaIdentificativa = "RS" & tsl5.Bancos.SEPA.Utilidades.FechaHoraSEPA(Now)

            tsl5.SEPA1914xml.Utilidades.GeneraFichero19_14xml(df, Fichero, True)

        Catch ex As Exception
            Throw New Exception(ex.Message, ex)

        End Try

    End Sub
    ''' <summary>
    ''' A background call runs the query on the thread pool while the container is disabled. A
    ''' foreground call runs it on the UI thread behind the splash screen. Either way the grid and
    ''' DataContext get the result, errors go to a message box, and Finally always re-enables the
    ''' container and closes the splash.
    ''' </summary>
    Public Async Sub ObtieneRecibosAsync(bd As gestionseltefenEntities, Background As Boolean)
        Try
            Dim Rec As New List(Of vf_recibosextendidos)
            Dim FechaFin As New Date?
            ' An empty date editor leaves FechaFin as Nothing, so no FechaEfecto limit is applied.
            If teFechaFin.EditValue IsNot Nothing Then FechaFin = teFechaFin.EditValue
            If Background Then
                ContenedorAplicacion.IsEnabled = False
                Await System.Threading.Tasks.Task.Run(Sub() Rec = ObtieneRecibos(bd, Background, FechaFin))
            Else
                If DXSplashScreen.IsActive = False Then DXSplashScreen.Show(Of SplashScreenJalberen)()
                DXSplashScreen.SetState("Buscando Recibos ...")
                Rec = ObtieneRecibos(bd, Background, FechaFin)
            End If
            gc.ItemsSource = Rec

            DataContext = Rec

        Catch ex As Exception
            If DXSplashScreen.IsActive Then DXSplashScreen.Close()
            DXMessageBox.Show(ex.Message, "Error")
        Finally
            ContenedorAplicacion.IsEnabled = True
            If DXSplashScreen.IsActive Then DXSplashScreen.Close()
        End Try
    End Sub
End Class
