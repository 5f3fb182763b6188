' A window that records an objectives settlement for one agent: an agent is picked from the combo,
' a taxable base is typed in, and accepting posts a journal entry, creates the settlement with its
' invoice number and queues a mail carrying the zipped invoice PDF. btAceptar_Click does the whole
' run on the window's single context and connection. Each step is saved in turn so the next one
' can use its generated keys: the counter, then the entry, the settlement, the file and the mail
' record, before one commit. Any exception rolls the run back, closes the splash and swaps in a
' fresh context. ObtieneCuentaAgente resolves the agent's ledger account and creates it if it is
' not found.
Imports System.Windows
Imports DevExpress.Xpf.Core
Imports bdGestionSeltefen
Imports tsl5.Datos
Imports tsl5.Datos.EntityFramework
Imports tsl5.Extensiones.StringExtensions

Public Class dxwNuevaLiqAgObj

    ''' <summary>
    ''' One context serves the window until an attempt fails, when it is replaced. The saves of an
    ''' attempt share one transaction.
    ''' </summary>
    Private bd As gestionseltefenEntities = gestionseltefenEntities.NuevoContexto(False, False, True, Nothing, True, Nothing)

    Private Sub dxwNuevaLiqAgObj_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        ' The query is deferred and runs against the window's context when the combo reads it. It
        ' offers only agents with no FechaBaja, ordered by name.
        cbAge.ItemsSource = From x As agentes In bd.agentes Where x.FechaBaja.HasValue = False Order By x.Nombre
        cbAge.Focus()
    End Sub

    Private Sub btCancelar_Click(sender As Object, e As RoutedEventArgs)
        DialogResult = False
        Me.Close()
    End Sub

    Private Sub btAceptar_Click(sender As Object, e As RoutedEventArgs)
        Dim transaccion As System.Data.Common.DbTransaction = Nothing
        Try
            ' Both controls must hold a value, and the base must be strictly positive (checked at
            ' 33). Otherwise a message is shown and nothing is touched.
            If cbAge.EditValue IsNot Nothing AndAlso tbBaseImponible.EditValue IsNot Nothing Then
                Dim idagente As Integer = cbAge.EditValue
                Dim baseimponible As Double = tbBaseImponible.EditValue
                If baseimponible > 0 Then
                    ' The entry is dated with the local date, and the exercise must contain that
                    ' date and have no closing date. When none matches, the method exits before
                    ' any change is made to the context.
                    Dim fecha As Date = Today
                    ''''Buscamos el ejercicio
                    Dim ejercicio As ejercicioscontables = (From x As ejercicioscontables In bd.ejercicioscontables Where x.FechaInicio <= fecha And x.FechaFin >= fecha And x.FechaCierre.HasValue = False).FirstOrDefault
                    If ejercicio Is Nothing Then
                        DXMessageBox.Show("No existe un ejercicio contable abierto para la fecha actual", "Atención")
                        Exit Sub
                    End If

                    ''''Incrementamos el mumero de la numeracion de remesas
                    Dim numeracion As enumeraciones = (From x As enumeraciones In bd.enumeraciones Where x.Codigo = "CONT.NUMGEN").First
                    ' The increment lives only in memory until the save at 49. If a First call
                    ' before that point throws, the catch drops the whole context, and the
                    ' increment with it.
                    numeracion.ValorNumerico1 += 1
                    ' The counter is saved before anything else, in the transaction that the
                    ' settlement's saves share. Any later failure undoes them all.
                    If bd.Connection.State <> System.Data.ConnectionState.Open Then bd.Connection.Open()
                    transaccion = bd.Connection.BeginTransaction()
                    bd.SaveChanges()

                    'Obtenemos el email del usuario que esta registrado
                    Dim emailusuario As String = (From x As usuarios In bd.usuarios Where x.idUsuario = dsc.idUsuario).First.email

                    ' ''''Recuperamos el correo que lanza los correos
                    Dim servidorcorreos As cuentascorreo = (From x As cuentascorreo In bd.cuentascorreo Where x.Codigo = "SEG.GENERALES").First

                    If Not DXSplashScreen.IsActive Then DXSplashScreen.Show(Of tsWPF.SplashScreenJalberen)(WindowStartupLocation.CenterScreen)
                    DXSplashScreen.SetState("Generando liquidación por objetivos ...")
                    ' Each of these lookups by code uses First, so a missing configuration row
                    ' throws inside the transaction and rolls back the counter already saved.
                    Dim idtipo As Integer = (From x As enumeraciones In bd.enumeraciones Where x.Codigo = "TIPLIQAG.LIQOBJ").First.idEnumeracion

                    ' The settlement and invoice dates come from AhoraMysql on this context, while
                    ' the entry uses the local Today and the local Now.
                    Dim fechahoy As Date = tsl5.bbdd.AhoraMysql(bd)

                    ' Only the accounts of the chosen exercise are loaded: those starting with 410
                    ' and four fixed numbers. The fixed-number lookups at 123, 137 and 164 throw
                    ' when one of these is missing from the exercise.
                    Dim cuentas As List(Of cuentas) = (From x As cuentas In ejercicio.cuentas Where x.NumeroCuenta.StartsWith("410") Or x.NumeroCuenta = "57200001" Or x.NumeroCuenta = "62300001" Or x.NumeroCuenta = "62300002" Or x.NumeroCuenta = "47500000").ToList
                    Dim conceptos As List(Of conceptosapuntes) = bd.conceptosapuntes.ToList
                    ' The list holds all agents, including those with FechaBaja. First throws if
                    ' the picked id is not among them.
                    Dim agentes As List(Of agentes) = bd.agentes.ToList

                    Dim idtipoadjunto As Integer = (From x As enumeraciones In bd.enumeraciones Where x.Codigo = "TIPFIC.ADJCOR").First.idEnumeracion
                    Dim com As Byte() = (From x As plantillas In bd.plantillas Where x.Codigo = "FACTURASIVA").First.ficheros.Fichero
                    Dim sin As Byte() = (From x As plantillas In bd.plantillas Where x.Codigo = "FACTURACIVA").First.ficheros.Fichero
                    ' The value is nullable. Its .Value is read at 80 only for agents with
                    ' SinAcreditacion, so a missing value fails only for those agents.
                    Dim porcIVA As Double? = (From x As enumeraciones In bd.enumeraciones Where x.Codigo = "CONF.PIVA").First.ValorNumerico1

                    Dim idserieiva As Integer = (From x As seriesfacturas In bd.seriesfacturas Where x.Serie = "01").First.idSerieFactura
                    Dim idseriesiniva As Integer = (From x As seriesfacturas In bd.seriesfacturas Where x.Serie = "02").First.idSerieFactura


                    Dim agente As agentes = agentes.First(Function(x) x.idAgente = idagente)
                    Dim baseconiva As Double = 0
                    Dim iva As Double = 0
                    ' With SinAcreditacion the typed amount is treated as VAT-inclusive and split.
                    ' With porcIVA 21 and 121.00 typed, the base is round(121/1.21) = 100.00 and
                    ' the VAT is 21.00. Any other agent keeps the typed amount as the base with
                    ' zero VAT. With 100.00 typed and IRPF 15, the total is 100.00 + 0 - 15.00 =
                    ' 85.00.
                    If (agente.SinAcreditacion = True) Then
                        ' Rounding is done to cents, with halves away from zero. A tiny amount can
                        ' leave zero VAT: 0.01 / 1.21 rounds to 0.01, so the VAT is 0.00.
                        baseconiva = Math.Round(baseimponible / (1 + (porcIVA.Value / 100)), 2, MidpointRounding.AwayFromZero)
                        iva = Math.Round(baseimponible - baseconiva, 2, MidpointRounding.AwayFromZero)
                    Else
                        baseconiva = baseimponible
                    End If
                    ' This is the withholding amount, not a rate, and it is taken on the base
                    ' without VAT. With a base of 100.00 and IRPF 15 it is 15.00, so the total is
                    ' 100.00 + 21.00 - 15.00 = 106.00. An agent without IRPF is treated as having
                    ' no withholding.
                    Dim irpfporc As Double = Math.Round(baseconiva * agente.IRPF.GetValueOrDefault() / 100, 2, MidpointRounding.AwayFromZero)
                    ' Worked through the SinAcreditacion example with IRPF 15: the total is 100.00
                    ' + 21.00 - 15.00 = 106.00, and this total is the amount invoiced and posted
                    ' against the agent.
                    Dim total As Double = Math.Round(baseconiva + iva - irpfporc, 2, MidpointRounding.AwayFromZero)

                    ''''''Creamos el asiento
                    Dim asiento As asientos = New asientos
                    ' The entry is added first, and each line is then tied to it both through
                    ' .asientos and through apuntes.Add.
                    bd.asientos.AddObject(asiento)
                    With asiento
                        .Fecha = fecha
                        .idEjercicio = ejercicio.idEjercicio
                        .Tipo = tiposasientos.Normal
                        .FechaIntroduccion = Now
                        .idUsuario = dsc.idUsuario
                    End With

                    ''''Obtenemos el apunte de la cuenta del agente
                    Dim apunteagente As apuntes = New apuntes
                    With apunteagente
                        .asientos = asiento
                        Dim numcuenta As String = agente.CuentaContableC
                        ' The agent account is resolved here and again at 150. An account found in
                        ' the database but not in the cached list is queried again on the second
                        ' call.
                        .idCuenta = ObtieneCuentaAgente(bd, cuentas, ejercicio.idEjercicio, agente)
                        ' The lines balance. In the example the debits are 121.00 (base plus VAT)
                        ' + 106.00 = 227.00, and the credits are 106.00 + 15.00 (IRPF) + 106.00 =
                        ' 227.00. With no IRPF, the total equals base plus VAT, so both sides
                        ' still match.
                        .Haber = Math.Round(total, 2, MidpointRounding.AwayFromZero)
                        .Debe = 0
                        .Concepto = "LIQ POR OBJETIVOS " & agente.Nombre
                        .idConcepto = conceptos.First(Function(X) X.Codigo = "013").idConcepto
                    End With
                    ''''''''''
                    asiento.apuntes.Add(apunteagente)

                    ''''''''''''''''''''Obtenemos el apunte de la cuenta de la retencion
                    If (agente.IRPF.GetValueOrDefault() > 0) Then
                        Dim apunteirpf As apuntes = New apuntes
                        With apunteirpf
                            .asientos = asiento
                            Dim numcuenta As String = "47500000"
                            .idCuenta = cuentas.First(Function(X) X.NumeroCuenta = numcuenta).idCuenta
                            .Haber = irpfporc
                            .Debe = 0
                            .Concepto = "LIQ POR OBJETIVOS " & agente.Nombre
                            .idConcepto = conceptos.First(Function(X) X.Codigo = "014").idConcepto
                        End With
                        asiento.apuntes.Add(apunteirpf)
                    End If

                    ''''''''''''''''''''Obtenemos el apunte de la cuenta de variable de comisiones de los agentes
                    Dim apunteCAgentes As apuntes = New apuntes
                    With apunteCAgentes
                        .asientos = asiento
                        ' The expense account depends only on whether the agent has a positive
                        ' IRPF, not on VAT.
                        Dim numcuenta As String = If(agente.IRPF.GetValueOrDefault() > 0, "62300001", "62300002")
                        .idCuenta = cuentas.First(Function(X) X.NumeroCuenta = numcuenta).idCuenta
                        .Debe = Math.Round(baseconiva + iva, 2, MidpointRounding.AwayFromZero)
                        .Haber = 0
                        .Concepto = "LIQ POR OBJETIVOS " & agente.Nombre
                        .idConcepto = conceptos.First(Function(X) X.Codigo = "013").idConcepto
                    End With
                    asiento.apuntes.Add(apunteCAgentes)

                    '''''''''Obtenemos el apunte de la cuenta del agente
                    Dim apunteagente1 As apuntes = New apuntes
                    With apunteagente1
                        .asientos = asiento
                        Dim numcuenta As String = agente.CuentaContableC
                        .idCuenta = ObtieneCuentaAgente(bd, cuentas, ejercicio.idEjercicio, agente)
                        .Debe = Math.Round(total, 2, MidpointRounding.AwayFromZero)
                        .Haber = 0
                        .Concepto = "LIQ POR OBJETIVOS " & agente.Nombre
                        .idConcepto = conceptos.First(Function(X) X.Codigo = "028").idConcepto
                    End With
                    ''''''''''
                    asiento.apuntes.Add(apunteagente1)

                    ''''''''''''''''Obtenemos el apunte de la cuenta de reparto y relacion agente
                    Dim apunteventasreparto As apuntes = New apuntes
                    With apunteventasreparto
                        .asientos = asiento
                        Dim numcuenta As String = "57200001"
                        .idCuenta = cuentas.First(Function(X) X.NumeroCuenta = numcuenta).idCuenta
                        .Haber = Math.Round(total, 2, MidpointRounding.AwayFromZero)
                        .Debe = 0
                        .Concepto = "LIQ POR OBJETIVOS " & agente.Nombre
                        .idConcepto = conceptos.First(Function(X) X.Codigo = "028").idConcepto
                    End With
                    ''''''''''
                    asiento.apuntes.Add(apunteventasreparto)

                    ' The entry's amount is the sum of its debit side, 227.00 in the example.
                    asiento.Importe = Math.Round(asiento.apuntes.Sum(Function(x) x.Debe), 2, MidpointRounding.AwayFromZero)
                    ' This save gives the entry its key, which the settlement needs at 192.
                    bd.SaveChanges()

                    ''''Creamos la liquidación
                    Dim nuevaliquidacion As liquidacionesagentes = New liquidacionesagentes
                    bd.liquidacionesagentes.AddObject(nuevaliquidacion)
                    With nuevaliquidacion
                        .idTipoLiquidacion = idtipo
                        .idAgente = agente.idAgente
                        .Fecha = fechahoy
                        ' Several fields are copied from the agent at creation time, so later
                        ' edits to the agent do not change this settlement.
                        .ReferenciaHP = "*NUEVO*"
                        .NumeroGeneracion = numeracion.ValorNumerico1
                        .BrutoComisiones = baseimponible
                        .BaseImponible = baseconiva
                        .IVA = iva
                        .PorcentajeIRPF = agente.IRPF
                        .IRPF = irpfporc
                        ' PorcentajeIVA is left unset when the VAT is zero. The same zero test at
                        ' 196 picks the series with Serie 02 rather than 01.
                        If iva <> 0 Then .PorcentajeIVA = porcIVA
                        .Importe = total
                        .idAsiento = asiento.idAsiento
                        .FechaFactura = fechahoy
                        .RazonSocial = agente.Nombre
                        .CIF = agente.CIF
                        .idSerieFactura = If(iva = 0, idseriesiniva, idserieiva)
                    End With
                    ' The invoice number is set before the settlement is saved. How it is derived
                    ' is left to ObtieneNumeroFactura.
                    nuevaliquidacion.NumeroFactura = nuevaliquidacion.ObtieneNumeroFactura()
                    bd.SaveChanges()

                    'Preparamos la informacion para el correo
                    Dim destinatario As String = agente.Email
                    Dim asunto As String = "Liquidaciones Por Objetivos (" & Now.Date.ToString("dd-MM-yyyy") & ")"
                    Dim cuerpo As String = "Distinguidos Sres., Adjunto le remitimos la factura correspondiente a la liquidación por objetivos. La factura asciende a " & total.ToString("c2") & "."
                    ''''Validamos que el agente tenga mail ''''
                    If Not destinatario.EsListaEmailsValida Then
                        destinatario = emailusuario
                        asunto &= " (Agente " & agente.Nombre & " sin correo)"
                    End If


                    Dim datosFactura As List(Of bdGestionSeltefen.CombinacionCorrespondencia.CombinacionCorrespondenciaFacturaAG) = bdGestionSeltefen.CombinacionCorrespondencia.Utilidades.ObtieneCCFacturaAG(nuevaliquidacion, False)
                    Dim plantillaFactura As Byte() = Nothing
                    ' The template depends on SinAcreditacion alone, using the plantillas rows
                    ' loaded at 68 and 69.
                    If (agente.SinAcreditacion = True) Then
                        plantillaFactura = sin
                    Else
                        plantillaFactura = com
                    End If
                    Dim pdffacturaemision As Byte() = Informes.GeneraPDF(plantillaFactura, datosFactura).ToArray
                    Dim fichapdf As New Dictionary(Of String, Byte())
                    ' The PDF is named after the invoice number set at 198 and is the only entry
                    ' in the zip.
                    fichapdf.Add("Factura " & nuevaliquidacion.NumeroFactura & ".pdf", pdffacturaemision)
                    Dim zipfactura As Byte() = tsZIP.zip.ComprimirArchivos(fichapdf)

                    'GUARDAMOS EL ARCHIVO ZIP para POSTERIORMENTE adjuntarlo AL CORREO
                    Dim ficheroadjunto As ficheros = New ficheros With {.idTipo = idtipoadjunto, .NombreFichero = "Liquidación Agente -" & Now.ToString("yyyyMMdd") & "-" & agente.Codigo & ".zip", .Descripcion = "Liquidación Agente. " & agente.Codigo, .Fecha = Utilidades.AhoraMysql(bd), .Fichero = zipfactura}
                    bd.ficheros.AddObject(ficheroadjunto)

                    ' This save gives the file its key, which the mail record references at 230.
                    bd.SaveChanges()

                    ' The mail record is created inside the same transaction, so a failure leaves
                    ' no mail queued for a settlement that was rolled back.
                    nuevaliquidacion.IdCorreo = bdGestionSeltefen.correos.GeneraRegistroCorreo(bd, asunto, cuerpo, servidorcorreos, destinatario, "", "contabilidad@empresa.example", ficheroadjunto.idFichero, False, "", emailusuario)

                    bd.SaveChanges()
                    ' After the commit the variable is cleared, so an exception thrown later
                    ' (splash, message or Close) does not try to roll back a transaction that is
                    ' already committed.
                    transaccion.Commit()
                    transaccion = Nothing
                    bd.Connection.Close()

                    DXSplashScreen.Close()

                    DXMessageBox.Show("Liquidación a Agente realizada correctamente", "Atención")

                    ' DialogResult True tells the caller that a settlement was created. Cancel
                    ' sets False.
                    DialogResult = True
                    Close()
                Else
                    DXMessageBox.Show("La base imponible debe ser mayor a 0", "Atención")
                End If
            Else
                DXMessageBox.Show("Son Obligatorios el Agente y la base imponible", "Atención")
            End If
        Catch ex As Exception
            ' Closes the splash so the error box is not hidden behind it. The saves of the
            ' attempt are rolled back.
            If transaccion IsNot Nothing Then
                transaccion.Rollback()
                bd.Connection.Close()
            End If
            If DXSplashScreen.IsActive Then DXSplashScreen.Close()
            ' Uncommitted changes of the failed attempt are discarded with the old context.
            bd = gestionseltefenEntities.NuevoContexto(False, False, True, Nothing, True, Nothing)
            ' The exception and the method's name are passed to GeneraRegistroCorreoExcepcion
            ' before the message is shown. The call runs after the context is replaced, so it does
            ' not run against the failed context.
            Utilidades.GeneraRegistroCorreoExcepcion(ex, "dxwNuevaLiqAgObj.btAceptar_Click", False, Nothing)
            DXMessageBox.Show(ex.Message, "Error")
        End Try
    End Sub

    ''' <summary>
    ''' The cached list is searched first, then the accounts of the exercise in the database, and
    ''' only then is an account created from the agent's CuentaContableC and name.
    ''' </summary>
    Private Function ObtieneCuentaAgente(bd As gestionseltefenEntities, ByRef ctas As List(Of cuentas), idejercicio As Integer, agente As agentes) As Integer
        Dim c As cuentas = ctas.FirstOrDefault(Function(x) x.NumeroCuenta = agente.CuentaContableC)
        If c Is Nothing Then
            c = (From x As cuentas In bd.cuentas Where x.NumeroCuenta = agente.CuentaContableC And x.idEjercicio = idejercicio).FirstOrDefault
            If c Is Nothing Then
                ' Only a newly created account is added to ctas, so later calls in the same run
                ' find it without creating a duplicate. An account found at 267 is not cached.
                c = cuentas.CreaCuenta(bd, idejercicio, agente.CuentaContableC, agente.Nombre, "AGENTE")
                ctas.Add(c)
            End If
        End If
        Return c.idCuenta
    End Function

End Class
