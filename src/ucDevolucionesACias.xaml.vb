' Lists dropped receipts that are still owed back to the insurance companies and, on save, records
' their return to each company. Cargado sets up the grid and the end date. EstableceDCPrincipal
' and the search button both call ObtieneRecibosAsync, which fills the grid through
' ObtieneRecibos. The save is handled entirely in the AntesGuardar handler: it groups the selected
' rows by company and, for each company, posts a balanced journal entry, records a returned-type
' liquidation, updates the receipts and policies, writes Excel files and queues an email. All
' queries and writes share the context in the bd field, which only ObtieneBD assigns, so ObtieneBD
' must run before permissions, searches or saves.
Imports DevExpress.Spreadsheet
Imports DevExpress.Xpf.Core
Imports DevExpress.Xpf.Editors
Imports System.Collections.Generic
Imports System.ComponentModel
Imports System.Data.Objects.SqlClient
Imports System.IO
Imports tsl5
Imports tsl5.Extensiones
Imports tsWPF
Imports tsWPF.Utilidades
Imports bdGestionSeltefen
Imports bdGestionSeltefen.Utilidades
Imports System.Data.Objects
Imports System.Windows

Partial Public Class ucDevolucionesACias
    Inherits tsUserControl

    ''' <summary>
    ''' Shared entity context; it is Nothing until ObtieneBD runs, and the search, permissions and
    ''' save code all read and write through it.
    ''' </summary>
    Private bd As gestionseltefenEntities

    Public Overrides ReadOnly Property idRegistroAplicacionActual As String
        Get
            Return "DevolucionesACompañias"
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
        docpanel.Caption = "Devolución de Recibos a Compañías"
    End Sub

    ''' <summary>
    ''' Grid columns are generated from every property of the view entity type. Selection mode is
    ''' switched on so that the save handler can read the checked rows from
    ''' gc.ElementosSeleccionados.
    ''' </summary>
    Public Overrides Sub Cargado()
        Dim t As Type = GetType(vf_recibosextendidos_lc)
        gc.AgregaTodosCampos(t, False, True)

        ' The end date defaults to today, so the first search includes every dropped receipt up to
        ' now.
        teFechaFin.EditValue = Today

        HabilitarRefresco = True

        GridSeleccion = gc
        ContenedorAplicacion.btSeleccionar.IsChecked = True
        ContenedorAplicacion.btGuardar.IsVisible = True
    End Sub

    ''' <summary>
    ''' A background call reloads only when the grid already has data, so an initial background load
    ''' leaves the grid empty until the user searches; Refrescar always reloads. The form always
    ''' reports the Editar state, whatever the outcome.
    ''' </summary>
    Public Overrides Function EstableceDCPrincipal(Optional Background As Boolean = False, Optional FuerzaNuevo As Boolean = False, Optional Refrescar As Boolean = False) As Comun.EstadosAplicacion
        Try
            If (Background AndAlso gc.ItemsSource IsNot Nothing) Or Refrescar Then
                ObtieneRecibosAsync(Background)
            End If
        Catch ex As Exception
            If DXSplashScreen.IsActive Then DXSplashScreen.Close()
            DXMessageBox.Show(ex.Message, "Error")
        End Try

        Return Comun.EstadosAplicacion.Editar
    End Function

    Public Overrides Function ObtieneBD() As Object
        bd = gestionseltefenEntities.NuevoContexto(False, False, True, Nothing, True, Nothing)
        Return bd
    End Function

    Public Overrides Function ObtienePermisos() As tsWPF.Permisos
        ' Permissions come from the "AP.CONTABILIDAD" entry for the current user, with deleting
        ' and creating switched off, so only the selection and save actions remain.
        Dim p As tsWPF.Permisos = bdGestionSeltefen.Utilidades.ObtienePermisos(bd, "AP.CONTABILIDAD", dsc.idUsuario)
        p.Eliminar = False
        p.Nuevos = False
        Return p
    End Function

    Public Sub New()
        MyBase.New()
        InitializeComponent()
    End Sub

    ''' <summary>
    ''' Clicking a link cell opens the receipt or the policy of the grid's current row, chosen by
    ''' the column's lower-cased field name; other columns do nothing.
    ''' </summary>
    Private Sub ap_Enlazar(Celda As DevExpress.Xpf.Grid.EditGridCellData, Defecto As Boolean) Handles Me.Enlazar
        Dim rec As vf_recibosextendidos_lc = gc.CurrentItem
        Select Case Celda.Column.FieldName.ToLower
            Case "codigorecibo"
                Dim av As New ucRecibo(Nothing, Nothing, Nothing)
                FuncionesDinamicas.AbrirAp(New ucRecibo(rec.idRecibo, Nothing, Nothing), "")
            Case "numeropoliza"
                FuncionesDinamicas.AbrirAp(New ucPolizaSG(rec.idPoliza, Nothing, Nothing), "")
        End Select
    End Sub

    ''' <summary>
    ''' Returns receipts with a drop date on or before FechaLimite whose effect date is already
    ''' past. It excludes the two drop causes looked up by code, receipts that already have a
    ''' company uncollection or liquidation date, and the two payment types looked up by code.
    ''' </summary>
    Public Overloads Function ObtieneRecibos(FechaLimite As Date) As List(Of vf_recibosextendidos_lc)
        Dim d As List(Of vf_recibosextendidos_lc) = Nothing
        Dim i As Integer
        ' A failing query, including a missing enumeration code making First throw, is retried.
        ' After the fourth failed attempt the exception is passed to the caller.
        While True
            Try
                ' The reference "today" comes from bbdd.AhoraMysql truncated to the day, not from
                ' the local clock. A receipt whose effect date is today is therefore excluded,
                ' because the comparison is strict.
                Dim FechaActual As Date = bbdd.AhoraMysql(bd).Date
                Dim idTipPagoCC As Integer = (From x As enumeraciones In bd.enumeraciones Where x.Codigo = "CABA.SUST").First.idEnumeracion
                Dim idTipPagoRCC As Integer = (From x As enumeraciones In bd.enumeraciones Where x.Codigo = "CABA.DES").First.idEnumeracion
                Dim idTipPagoCia As Integer = (From x As enumeraciones In bd.enumeraciones Where x.Codigo = "TIPP.CIA").First.idEnumeracion
                Dim idTipPagoFAE As Integer = (From x As enumeraciones In bd.enumeraciones Where x.Codigo = "TIPP.FAE").First.idEnumeracion
                d = (From x As vf_recibosextendidos_lc In bd.vf_recibosextendidos_lc Where x.FechaBaja.HasValue AndAlso x.idCausaBaja <> idTipPagoCC AndAlso x.idCausaBaja <> idTipPagoRCC AndAlso Not x.FechaDescobroCia.HasValue AndAlso Not x.FechaLiquidacionCia.HasValue AndAlso x.FechaBaja <= FechaLimite AndAlso FechaActual > x.FechaEfecto AndAlso x.idTipoPago <> idTipPagoFAE AndAlso x.idTipoPago <> idTipPagoCia).ToList
                Return d
            Catch ex As Exception
                i += 1
                If i > 3 Then
                    Throw
                End If
            End Try
        End While
        Return d
    End Function

    ''' <summary>
    ''' Every save ends up here; all persistence is done below, and the form's own save is always
    ''' cancelled.
    ''' </summary>
    Private Sub ucDevolucionesAcias_AntesGuardar(sender As Object, e As DevExpress.Xpf.Bars.ItemClickEventArgs, ByRef Cancelar As Boolean, ByRef MensajesError As Hashtable, EliminacionManual As Integer) Handles Me.AntesGuardar
        Try
            ' Cancelar is set before anything else, so every exit path, including the early
            ' returns and the catch block, reports the save as cancelled to the caller.
            Cancelar = True
            Dim recs As List(Of vf_recibosextendidos_lc) = (From x As vf_recibosextendidos_lc In gc.ElementosSeleccionados).ToList
            If recs.Count = 0 Then
                DXMessageBox.Show("No se ha seleccionado ningún recibo")
                Exit Sub
            End If
            If gc.ItemsSource Is Nothing Then
                DXMessageBox.Show("No se ha seleccionado ningún recibo", "Atención")
                Exit Sub
            End If

            Dim fbd As New System.Windows.Forms.FolderBrowserDialog
            fbd.Description = "Seleccione el directorio donde se guardarán los ficheros excel a generar"
            If fbd.ShowDialog = System.Windows.Forms.DialogResult.OK Then
                Dim Directorio = fbd.SelectedPath

                Dim FechaDevolucionCia As Date = bbdd.AhoraMysql(bd).Date
                ' The open fiscal year must contain the return date and must have no closing date.
                ' Without one, the whole save stops before anything is written.
                Dim ejcActual As ejercicioscontables = (From x As ejercicioscontables In bd.ejercicioscontables Where x.FechaInicio <= FechaDevolucionCia And x.FechaFin >= FechaDevolucionCia And Not x.FechaCierre.HasValue).FirstOrDefault
                If ejcActual Is Nothing Then
                    Throw New Exception("No existe ningún ejercicio contable abierto para la fecha " & FechaDevolucionCia.ToString)
                End If
                Dim email As String = (From x As usuarios In bd.usuarios Where x.idUsuario = dsc.idUsuario).First.email
                Dim idTipFicAdjCor As Integer = (From X As enumeraciones In bd.enumeraciones Where X.Codigo = "TIPFIC.ADJCOR").First.idEnumeracion

                ' One group per company code, in ascending code order; each later loop makes one
                ' entry, one liquidation, one file and one email per group.
                Dim listcompanias As List(Of IGrouping(Of String, vf_recibosextendidos_lc)) = recs.GroupBy(Function(x) x.CodigoCia).OrderBy(Function(x) x.First.CodigoCia).ToList
                Dim [of] As cuentascorreo = (From x As cuentascorreo In bd.cuentascorreo Where x.Codigo = "SEG.GENERALES").First

                Dim listCorreos As New List(Of CorreoEnviado)

                If Not DXSplashScreen.IsActive Then DXSplashScreen.Show(Of SplashScreenJalberen)(WindowStartupLocation.CenterScreen)
                DXSplashScreen.SetState("Devolviendo Recibos ...")
                ' Loads this year's accounts with the three prefixes once, so the per-company
                ' lookups below run in memory. Missing accounts are created here, before any entry
                ' is built, so the First calls further down always find their account.
                Dim ctasbd As List(Of cuentas) = (From x As cuentas In bd.cuentas Where x.idEjercicio = ejcActual.idEjercicio And (x.NumeroCuenta.StartsWith("4190") Or x.NumeroCuenta.StartsWith("7050") Or x.NumeroCuenta.StartsWith("4400"))).ToList
                For Each registroscia In listcompanias
                    Dim numfic As String = "4400" & registroscia.First.CodigoCia
                    ' Account numbers are the prefix followed by the company code; for example,
                    ' company "0008" needs "44000008", "70500008" and "41900008".
                    If Not ctasbd.Any(Function(x) x.NumeroCuenta = numfic) Then ctasbd.Add(cuentas.CreaCuenta(bd, ejcActual.idEjercicio, numfic, "RBOS A COBRAR " & registroscia.First.Compania, ""))
                    numfic = "7050" & registroscia.First.CodigoCia
                    If Not ctasbd.Any(Function(x) x.NumeroCuenta = numfic) Then ctasbd.Add(cuentas.CreaCuenta(bd, ejcActual.idEjercicio, numfic, "COMISIONES " & registroscia.First.Compania, ""))
                    numfic = "4190" & registroscia.First.CodigoCia
                    If Not ctasbd.Any(Function(x) x.NumeroCuenta = numfic) Then ctasbd.Add(cuentas.CreaCuenta(bd, ejcActual.idEjercicio, numfic, registroscia.First.Compania, ""))
                Next

                Dim lconceptos As List(Of conceptosapuntes) = bd.conceptosapuntes.ToList
                Dim idTipLiquiDevuelto As Integer = (From x As enumeraciones In bd.enumeraciones Where x.Codigo = "TIPLIQ.DEVUELTO").First.idEnumeracion
                Dim idTipLiquiDCobro As Integer = (From x As enumeraciones In bd.enumeraciones Where x.Codigo = "TIPLIQ.DESCOBRO").First.idEnumeracion
                Dim idTipLiquiLiquidacion As Integer = (From x As enumeraciones In bd.enumeraciones Where x.Codigo = "TIPLIQ.LIQUIDACION").First.idEnumeracion
                Dim idTipLiquiSubsanado As Integer = (From x As enumeraciones In bd.enumeraciones Where x.Codigo = "CABA.SUST").First.idEnumeracion
                Dim idTipLiquiDevRecCC As Integer = (From x As enumeraciones In bd.enumeraciones Where x.Codigo = "CABA.DES").First.idEnumeracion
                Dim idCauBajDup As Integer = (From x As enumeraciones In bd.enumeraciones Where x.Codigo = "CABA.DUP").First.idEnumeracion
                Dim idCauBajER As Integer = (From x As enumeraciones In bd.enumeraciones Where x.Codigo = "CABA.ER").First.idEnumeracion
                Dim idCauBajCIE As Integer = (From x As enumeraciones In bd.enumeraciones Where x.Codigo = "CABA.CIE").First.idEnumeracion
                Dim idCauBajPAG As Integer = (From x As enumeraciones In bd.enumeraciones Where x.Codigo = "CABA.PGO").First.idEnumeracion
                Dim idCauBajAño5N As Integer = (From x As enumeraciones In bd.enumeraciones Where x.Codigo = "CABA.05N").First.idEnumeracion
                Dim FechDevLiq As Date = bbdd.AhoraMysql(bd)
                ' The generation counter is increased and saved at once. The new value is stamped
                ' on every liquidation made in this run and is used at the end to date the
                ' matching registrosactualizados rows.
                Dim numgen As enumeraciones = (From x As enumeraciones In bd.enumeraciones Where x.Codigo = "CONT.NUMGEN").First
                numgen.ValorNumerico1 += 1
                bd.SaveChanges()
                Dim idsitDescobro As Integer = (From x As enumeraciones In bd.enumeraciones Where x.Codigo = "SITR.DC").First.idEnumeracion
                Dim companiasbd As List(Of companias) = bd.companias.ToList
                Dim FechaLimiteDevolucion As Date = teFechaFin.EditValue
                Dim idTipPagoCia As Integer = (From x As enumeraciones In bd.enumeraciones Where x.Codigo = "TIPP.CIA").First.idEnumeracion
                Dim idTipPagoFAE As Integer = (From x As enumeraciones In bd.enumeraciones Where x.Codigo = "TIPP.FAE").First.idEnumeracion

                ' Tracked receipt entities matching the same rules as the search, loaded once so
                ' that most selected rows are found in memory; the loop below queries individually
                ' for any that are not found here.
                Dim recsbd As List(Of recibos) = (From x As recibos In bd.recibos Where x.FechaBaja.HasValue AndAlso (x.idCausaBaja.Value <> idTipLiquiSubsanado AndAlso x.idCausaBaja.Value <> idTipLiquiDevRecCC AndAlso Not x.liquidacionescompaniasrecibos.Any(Function(Y) Y.liquidacionescompanias.idTipoLiquidacion = idTipLiquiDevuelto OrElse Y.liquidacionescompanias.idTipoLiquidacion = idTipLiquiDCobro OrElse Y.liquidacionescompanias.idTipoLiquidacion = idTipLiquiLiquidacion) AndAlso x.FechaBaja.Value <= FechaLimiteDevolucion AndAlso FechaDevolucionCia > x.FechaEfecto AndAlso x.idTipoPago.Value <> idTipPagoFAE AndAlso x.idTipoPago.Value <> idTipPagoCia)).ToList
                For Each registroscia In listcompanias
                    ' The entry is attached to the context before its lines are built, so that the
                    ' lines, which point to it through .asientos, are saved together with it.
                    Dim asi As New asientos
                    bd.asientos.AddObject(asi)
                    With asi
                        .Fecha = FechaDevolucionCia
                        .idEjercicio = ejcActual.idEjercicio
                        .Tipo = tiposasientos.Normal
                        .FechaIntroduccion = Now
                        .idUsuario = dsc.idUsuario
                    End With

                    'cta 4190
                    Dim CtaPercibidos = New apuntes
                    With CtaPercibidos
                        .asientos = asi
                        Dim numfic = "4190" & registroscia.First.CodigoCia
                        .idCuenta = (From x As cuentas In ctasbd Where x.NumeroCuenta = numfic).First.idCuenta
                        .Haber = 0
                        ' Net owed to the company: total minus commission, external surcharge and
                        ' consortium commission. For a receipt with total 100, commission 10,
                        ' surcharge 2 and consortium 1, this debit is 87.
                        .Debe = Math.Round(registroscia.Sum(Function(x) x.TotalRecibo.Value - x.ComisionReciboPrimaNeta.Value - x.SeltefenRecargoExterno.Value - x.SeltefenComisionConsorcio.Value), 2, MidpointRounding.AwayFromZero)
                        .Concepto = registroscia.First.Compania
                        .idConcepto = (From x As conceptosapuntes In lconceptos Where x.Codigo = "007").First.idConcepto
                    End With
                    asi.apuntes.Add(CtaPercibidos)

                    'cta 7050
                    Dim CtaCom = New apuntes
                    With CtaCom
                        .asientos = asi
                        Dim numfic = "7050" & registroscia.First.CodigoCia
                        .idCuenta = (From x As cuentas In ctasbd Where x.NumeroCuenta = numfic).First.idCuenta
                        ' Commission side of the same receipts; in the example, 10 + 2 + 1 = 13.
                        ' Together with the 87 above it makes up the full total.
                        .Debe = Math.Round(registroscia.Sum(Function(x) x.ComisionReciboPrimaNeta.Value + x.SeltefenRecargoExterno.Value + x.SeltefenComisionConsorcio.Value), 2, MidpointRounding.AwayFromZero)
                        .Haber = 0
                        .Concepto = registroscia.First.Compania
                        .idConcepto = (From X As conceptosapuntes In lconceptos Where X.Codigo = "008").First.idConcepto
                    End With
                    asi.apuntes.Add(CtaCom)

                    Dim CtaCli = New apuntes
                    With CtaCli
                        .asientos = asi
                        Dim numfic = "4400" & registroscia.First.CodigoCia
                        .idCuenta = (From x As cuentas In ctasbd Where x.NumeroCuenta = numfic).First.idCuenta
                        ' Credit of the receipt totals; in the example it is 100, which equals 87
                        ' + 13, so the entry balances unless the separate rounding of the three
                        ' sums differs by a cent.
                        .Haber = Math.Round(registroscia.Sum(Function(x) x.TotalRecibo.Value), 2, MidpointRounding.AwayFromZero)
                        .Debe = 0
                        .Concepto = registroscia.First.Compania
                        .idConcepto = (From X As conceptosapuntes In lconceptos Where X.Codigo = "007").First.idConcepto
                    End With
                    asi.apuntes.Add(CtaCli)

                    ' The entry amount is the debit total, 100 in the example.
                    asi.Importe = asi.apuntes.Sum(Function(x) x.Debe)
                    ' Saving here gives the new entry its database key, which the liquidation
                    ' below stores in idAsiento.
                    bd.SaveChanges()

                    Dim LiqCia As New liquidacionescompanias
                    With LiqCia
                        .idTipoLiquidacion = idTipLiquiDevuelto
                        .Fecha = FechDevLiq
                        .ReferenciaHP = "*NUEVO*"
                        .NumeroGeneracion = CType(numgen.ValorNumerico1, Integer?)
                        ' Rounded to cents, halves away from zero, as the entry lines are.
                        .Importe = Math.Round(registroscia.Sum(Function(x) x.LiquidoCia), 2, MidpointRounding.AwayFromZero)
                        .idAsiento = asi.idAsiento
                    End With
                    bd.liquidacionescompanias.AddObject(LiqCia)

                    ' Each selected receipt of the company is marked as uncollected and linked to
                    ' the new liquidation with its full total.
                    For Each rec In registroscia
                        Dim registrobd As recibos = recsbd.FirstOrDefault(Function(x) x.idRecibo = rec.idRecibo)
                        If registrobd Is Nothing Then
                            'Era un recibo distinto de otra categoría (ercc cc incobrable o banco ya devuelto)
                            registrobd = (From X As recibos In bd.recibos Where X.idRecibo = rec.idRecibo).First
                        End If
                        registrobd.idSituacion = idsitDescobro
                        ' The policy is closed only when the drop cause is none of the four causes
                        ' listed. Cause CIE closes it only for company "0002". The policy must
                        ' also have no other active receipt due on or after this one. The receipt
                        ' itself has a drop date, so it never blocks its own policy.
                        If registrobd.idCausaBaja <> idCauBajDup AndAlso registrobd.idCausaBaja <> idCauBajER AndAlso registrobd.idCausaBaja <> idCauBajPAG AndAlso registrobd.idCausaBaja <> idCauBajAño5N Then
                            If Not (registrobd.idCausaBaja = idCauBajCIE AndAlso registrobd.polizassg.companias.Codigo <> "0002") Then
                                If Not registrobd.polizassg.recibos.Any(Function(x) x.FechaVencimiento >= registrobd.FechaVencimiento AndAlso Not x.FechaBaja.HasValue) Then
                                    ' The policy takes the receipt's drop date and cause. For
                                    ' example, if the only later receipt of the policy is also
                                    ' dropped, the policy closes with this receipt's data.
                                    registrobd.polizassg.FechaBaja = registrobd.FechaBaja
                                    registrobd.polizassg.idCausaBaja = registrobd.idCausaBaja
                                End If
                            End If
                        End If
                        Dim liqreccia As New liquidacionescompaniasrecibos
                        liqreccia.idRecibo = rec.idRecibo
                        liqreccia.Importe = registrobd.TotalRecibo
                        LiqCia.liquidacionescompaniasrecibos.Add(liqreccia)
                    Next
                    ' Entry lines, liquidation, receipt changes and policy closures for this
                    ' company are saved together, before the file and email steps run.
                    bd.SaveChanges()
                    'FIN libro diario

                    'Generación de fichero
                    Dim codcia As String = registroscia.First.CodigoCia
                    Dim CiaFic = (From x As companias In bd.companias Where x.Codigo = codcia).First
                    Dim destinatario As String = CiaFic.emailLiquidacion
                    Dim Asunto As String = "Listado de recibos devueltos (" & Now.Date.ToString("dd-MM-yyyy") & ")"
                    Dim Mensaje As String = "Distinguidos Sres., Adjunto le remitimos listado de recibos devueltos."
                    Dim emailaviso = email
                    ' When the company has no valid liquidation address, the email goes to the
                    ' user instead. The subject names the company, and the copy address is cleared
                    ' so that the user is not sent the same message twice.
                    If Not destinatario.EsListaEmailsValida Then
                        destinatario = email
                        Asunto &= " (Compañía " & CiaFic.Nombre & " sin correo)"
                        emailaviso = ""
                    End If
                    ' One row per receipt of this company, with only the columns the company
                    ' needs; the same bytes are stored in the database and written to disk.
                    Dim datosficcorreo = (From x As vf_recibosextendidos_lc In registroscia Select New With {.Numeropoliza = x.NumeroPoliza, .NumeroRecibo = x.NumeroRecibo, .FechaEfecto = x.FechaEfecto, .TotalRecibo = x.TotalRecibo, .Tiporecibo = x.TipoRecibo, .CodigoDevolucion = x.CodigoDevolucionBanco, .MotivoBaja = x.MotivoBajaCia}).ToList
                    Dim ficcorreo As Byte() = IEnumerableAExcel(datosficcorreo)
                    Dim fic As New ficheros
                    fic.idTipo = idTipFicAdjCor
                    fic.NombreFichero = "DevolucionACia-" & codcia & "-" & Now.ToString("yyyyMMdd") & "-" & codcia & ".xlsx"
                    fic.Descripcion = "Liquidación Cia. " & codcia
                    fic.Fecha = bdGestionSeltefen.Utilidades.AhoraMysql(bd)
                    fic.Fichero = ficcorreo
                    ' The attachment is saved before the email is registered, so that
                    ' fic.idFichero holds the new key.
                    bd.ficheros.AddObject(fic)
                    bd.SaveChanges()

                    ' The disk copy gets a name that does not yet exist in the chosen folder, so
                    ' earlier files from the same day are kept.
                    Dim nomfic As String = tsl5.Utilidades.ObtieneFicheroNoExistente(Directorio, "DevolucionACia-" & codcia & "-" & Now.ToString("yyyyMMdd") & "-" & codcia, "xlsx")
                    File.WriteAllBytes(nomfic, ficcorreo)
                    ' Queues the email from the shared "SEG.GENERALES" account with the stored
                    ' workbook attached, using the user's address as the copy address and as the
                    ' last argument.
                    bdGestionSeltefen.correos.GeneraRegistroCorreo(bd, Asunto, Mensaje, [of], destinatario, "", emailaviso, fic.idFichero, False, "", email)

                    Dim c As New CorreoEnviado
                    With c
                        .Compañía = CiaFic.Nombre
                        .EmailDestino = destinatario
                        .NumeroRecibosDevueltos = registroscia.Count
                        .ImporteRecibosDevueltos = Math.Round(registroscia.Sum(Function(x) x.TotalRecibo.Value), 2, MidpointRounding.AwayFromZero)
                    End With
                    ' Summary row for this company: the number of receipts and their rounded
                    ' total.
                    listCorreos.Add(c)
                    bd.SaveChanges()
                Next

                'Fichero EXCEL que volcaremos sobre el registro de liquidación
                Dim datosficep = (From x As vf_recibosextendidos_lc In recs Order By x.CodigoCia Select New With {.Compañía = x.CodigoCia, .Numeropoliza = x.NumeroPoliza, .NumeroRecibo = x.NumeroRecibo, .FechaEfecto = x.FechaEfecto, .TotalRecibo = x.TotalRecibo, .Tiporecibo = x.TipoRecibo, .CodigoDevolucion = x.CodigoDevolucionBanco, .MotivoBaja = x.MotivoBajaCia}).ToList
                Dim ficep As Byte() = IEnumerableAExcel(datosficep)

                Dim nomficep As String = tsl5.Utilidades.ObtieneFicheroNoExistente(Directorio, "DevolucionesACias-" & Now.ToString("yyyyMMdd"), "xlsx")
                File.WriteAllBytes(nomficep, ficep)

                ' Stamps the current time on rows of this run's generation number that have no
                ' creation date yet.
                bd.ExecuteStoreCommand("UPDATE registrosactualizados  SET FechaCreacion=Now() where FechaCreacion Is null and NumeroGeneracion={0};", numgen.ValorNumerico1)
                ' Clearing the grid means the processed receipts cannot be saved a second time; a
                ' new search is needed.
                gc.ItemsSource = Nothing
            End If

            If DXSplashScreen.IsActive Then DXSplashScreen.Close()
        Catch ex As Exception
            If DXSplashScreen.IsActive Then DXSplashScreen.Close()
            FuncionesDinamicas.ErrorNoControladoAp(Me, ex)
            DXMessageBox.Show(ex.Message, "Error")
        End Try
    End Sub

    ''' <summary>
    ''' Per-company summary of one sent email: destination, receipt count and rounded total.
    ''' </summary>
    Private Class CorreoEnviado
        Public Property Compañía As String
        Public Property EmailDestino As String
        Public Property NumeroRecibosDevueltos As Integer
        Public Property ImporteRecibosDevueltos As Double
    End Class

    ''' <summary>
    ''' Writes one receipt number per line to a timestamped text file, ordered by receipt number.
    ''' The hour uses the 12-hour "hh" pattern, and a name already taken gets "-1", "-2" and so on.
    ''' </summary>
    Private Sub GeneraFicheroLiq_0002(Directorio As String, recscia As IGrouping(Of String, vf_recibosextendidos_lc))
        Dim nomficep = Directorio & "\0002-" & Now.ToString("yyyyMMddhhmmss") & ".txt"
        Dim i As Integer
        While File.Exists(nomficep)
            i += 1
            nomficep = Directorio & "\0002-" & Now.ToString("yyyyMMddhhmmss") & "-" & i.ToString & ".txt"
        End While

        Using ficep As TextWriter = New StreamWriter(nomficep)

        For Each regpoliza In recscia.OrderBy(Function(x) x.NumeroRecibo)
            Dim numrec As String = regpoliza.NumeroRecibo.Trim
            ' A trailing non-digit is dropped: "12345A" becomes "12345", while "12345" is kept as
            ' it is.
            If Not "0123456789".Contains(numrec.Substring(numrec.Length - 1, 1)) Then numrec = numrec.Substring(0, numrec.Length - 1)
            ficep.WriteLine(numrec)
        Next

        ficep.Flush()
        ficep.Close()
        End Using
    End Sub

    ''' <summary>
    ''' Writes receipt numbers, passed through Acortar(10), down column A of a new workbook saved
    ''' under a timestamped .csv name. A name already taken gets a numeric suffix.
    ''' </summary>
    Private Sub GeneraFicheroLiq_0008(Directorio As String, recscia As IGrouping(Of String, vf_recibosextendidos_lc))
        Dim nomficep = Directorio & "\0008-" & Now.ToString("yyyyMMddhhmmss") & ".csv"
        Dim i As Integer
        While File.Exists(nomficep)
            i += 1
            nomficep = Directorio & "\0008-" & Now.ToString("yyyyMMddhhmmss") & "-" & i.ToString & ".csv"
        End While

        Using ficep = New Workbook

        ' The counter is reset because the name loop may have advanced it, and the rows must start
        ' at A1.
        i = 0
        For Each regpoliza In recscia.OrderBy(Function(x) x.NumeroRecibo)
            i += 1
            ficep.Worksheets(0).Cells("A" & i.ToString).Value = regpoliza.NumeroRecibo.Acortar(10)
        Next

        ficep.SaveDocument(nomficep)
        End Using
    End Sub

    ''' <summary>
    ''' Same naming and row scheme as the 0008 file, with the receipt total rounded to cents, halves
    ''' away from zero, in column B.
    ''' </summary>
    Private Sub GeneraFicheroLiq_0025(Directorio As String, recscia As IGrouping(Of String, vf_recibosextendidos_lc))
        Dim nomficep = Directorio & "\0025-" & Now.ToString("yyyyMMddhhmmss") & ".xls"
        Dim i As Integer
        While File.Exists(nomficep)
            i += 1
            nomficep = Directorio & "\0025-" & Now.ToString("yyyyMMddhhmmss") & "-" & i.ToString & ".xls"
        End While

        Using ficep = New Workbook

        i = 0
        For Each regpoliza In recscia.OrderBy(Function(x) x.NumeroRecibo)
            i += 1
            ficep.Worksheets(0).Cells("A" & i.ToString).SetValue(regpoliza.NumeroRecibo)
            ficep.Worksheets(0).Cells("B" & i.ToString).SetValue(Math.Round(regpoliza.TotalRecibo.Value, 2, MidpointRounding.AwayFromZero))
        Next

        ficep.SaveDocument(nomficep)
        End Using
    End Sub

    ''' <summary>
    ''' Builds one ReciboLiquidado per receipt of the group and writes them as an Excel file under a
    ''' timestamped name that is not yet taken.
    ''' </summary>
    Private Sub GeneraFicheroLiq_0037(Directorio As String, recscia As IGrouping(Of String, vf_recibosextendidos_lc))
        Dim nomficep = Directorio & "\0037-" & Now.ToString("yyyyMMddhhmmss") & ".xls"
        Dim i As Integer = 0
        While File.Exists(nomficep)
            i += 1
            nomficep = Directorio & "\0037-" & Now.ToString("yyyyMMddhhmmss") & "-" & i.ToString & ".xls"
        End While

        Dim datosficep As List(Of ReciboLiquidado) = (From x As vf_recibosextendidos_lc In recscia Select New ReciboLiquidado With {.NumeroPoliza = x.NumeroPoliza, .Tomador = x.Tomador, .FechaEfecto = x.FechaEfecto, .Importe = x.TotalRecibo.Value, .Comisión = x.TotalComision.Value, .Líquido = x.LiquidoCia}).ToList
        File.WriteAllBytes(nomficep, IEnumerableAExcel(datosficep))
    End Sub

    ''' <summary>
    ''' Row shape for the 0037 file; the property names become the column headers of the generated
    ''' workbook.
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

    Private Sub BtBuscar_Click(sender As System.Object, e As System.Windows.RoutedEventArgs)
        ObtieneRecibosAsync(False)
    End Sub

    ''' <summary>
    ''' A background load disables the container and runs the query on the thread pool. A foreground
    ''' load shows the splash screen and queries on the UI thread. In both cases the grid and the
    ''' DataContext get the same list, and Finally re-enables the container and closes the splash
    ''' screen.
    ''' </summary>
    Public Async Sub ObtieneRecibosAsync(Background As Boolean)
        Try
            Dim ListaRecibos As New List(Of vf_recibosextendidos_lc)
            ' The date is read from the editor before any thread switch, because the background
            ' lambda cannot touch the control.
            Dim FechaLimite As Date = CDate(teFechaFin.EditValue)
            If Background Then
                ContenedorAplicacion.IsEnabled = False
                ' The query runs through the shared bd context from a pool thread while the
                ' container is disabled.
                Await Task.Run(Sub() ListaRecibos = ObtieneRecibos(FechaLimite))
            Else
                If Not DXSplashScreen.IsActive Then DXSplashScreen.Show(Of SplashScreenJalberen)(WindowStartupLocation.CenterScreen)
                DXSplashScreen.SetState("Buscando Recibos ...")
                ListaRecibos = ObtieneRecibos(FechaLimite)
            End If
            gc.ItemsSource = ListaRecibos
            Me.DataContext = ListaRecibos
        Catch ex As Exception
            If DXSplashScreen.IsActive Then DXSplashScreen.Close()
            DXMessageBox.Show(ex.Message, "Error")
        Finally
            ContenedorAplicacion.IsEnabled = True
            If DXSplashScreen.IsActive Then DXSplashScreen.Close()
        End Try
    End Sub

End Class
