' Lists receipts with a negative total, paid on a chosen date and not yet stamped with
' FechaImpresionTalon, and turns the user's selection into a transfer XML file plus a payment PDF.
' The search runs through ObtieneRecibosAsync and ObtieneRecibos, either from the search button or
' from a refresh, and fills the grid `gc`. Pressing save raises AntesGuardar, which checks the
' selection and stamps each chosen receipt. It then writes the XML through GeneraCuaderno3414,
' stores that file and builds the PDF, all inside one database transaction. Every query and save
' goes through the single context `bd`, so ObtieneBD must have run first.
Imports System.Windows
Imports tsWPF
Imports bdGestionSeltefen.gestionseltefenEntities
Imports bdGestionSeltefen
Imports bdGestionSeltefen.Utilidades
Imports tsl5.Extensiones
Imports tsl5.Extensiones.ObjectExtensions
Imports DevExpress.Xpf.Grid
Imports DevExpress.Xpf.Core
Imports DevExpress.Xpf.Docking
Imports System.Linq.Dynamic.DynamicExpression
Imports System.Threading.Tasks
Imports DevExpress.Xpf.Bars


Public Class ucGeneraTransferenciaExtornos
    Inherits tsUserControl

#Region "Declaraciones"
    ''' <summary>
    ''' The one context that the search, the permission check and the save all share, assigned by
    ''' ObtieneBD.
    ''' </summary>
    Dim bd As bdGestionSeltefen.gestionseltefenEntities
#End Region
#Region "Propiedades Implementadas"
    Public Overrides ReadOnly Property idRegistroAplicacionActual As String
        Get
            Return "GeneraTransferenciaExtornos"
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
#End Region
    ''' <summary>
    ''' Left empty: this screen has no secondary data sources to bind.
    ''' </summary>
    Public Overrides Sub EstableceDataContextSecundarios(Optional Background As Boolean = False)

    End Sub


    Public Overrides Sub EstableceTitulo()
        docpanel.Caption = "Genera Transferencia Recibos Extorno"
    End Sub


    Public Overrides Sub Cargado()

        ' The search date and the transfer date both start at today, so a first search lists
        ' receipts paid today.
        teFechaInicio.EditValue = Today
        teFechaTransferencia.EditValue = Today

        AgregaTodosCampos(gc, GetType(vf_recibosextendidos), False, True)

        HabilitarRefresco = True
        GridSeleccion = gc
        ' Selection mode is switched on because the save works only on the rows ticked in `gc`.
        ContenedorAplicacion.btSeleccionar.IsChecked = True

        ' The save button is shown because pressing it is what starts the generation in
        ' AntesGuardar.
        ContenedorAplicacion.btGuardar.IsVisible = True

    End Sub


    Public Overrides Function EstableceDCPrincipal(Optional Background As Boolean = False, Optional FuerzaNuevo As Boolean = False, Optional Refrescar As Boolean = False) As tsWPF.Comun.EstadosAplicacion


        Try

            ' Reloads only on an explicit refresh, or on a background call once the grid already
            ' holds data. The first load is left to the search button.
            If (Background AndAlso gc.ItemsSource IsNot Nothing) Or Refrescar Then

                ObtieneRecibosAsync(bd, Background)

            End If

        Catch ex As Exception
            If DXSplashScreen.IsActive Then DXSplashScreen.Close()
            DXMessageBox.Show(ex.Message, "Error")
        End Try


        ' Returns Inicio whatever happens, including after an error has already been shown.
        Return tsWPF.Comun.EstadosAplicacion.Inicio



    End Function


    Public Overrides Function ObtieneBD()
        bd = NuevoContexto(False, False, True, Nothing, True, Nothing)
        Return bd
    End Function

    Public Overrides Function ObtienePermisos() As tsWPF.Permisos

        ' Takes the permissions of AP.CONTABILIDAD for the current user, then turns off deleting
        ' and creating, because this screen only acts on existing receipts.
        Dim p As tsWPF.Permisos = bdGestionSeltefen.Utilidades.ObtienePermisos(bd, "AP.CONTABILIDAD", dsc.idUsuario)


        p.Eliminar = False
        p.Nuevos = False

        Return p

    End Function

    Sub New()

        ' Llamada necesaria para el diseñador.
        InitializeComponent()

        ' Agregue cualquier inicialización después de la llamada a InitializeComponent().
    End Sub

    Private Sub ap_Enlazar(Celda As DevExpress.Xpf.Grid.EditGridCellData, Defecto As Boolean) Handles Me.Enlazar

        Dim pg As vf_recibosextendidos = gc.CurrentItem
        ' Handles a click on a linked cell, using the lower-cased field name: a receipt code opens
        ' that receipt and a policy number opens that policy. Any other column does nothing.
        Select Case CType(Celda, GridCellData).Column.FieldName.ToLower

            Case "codigorecibo"
                Dim id As Integer = pg.idRecibo
                Dim aprp As ucRecibo = New ucRecibo

                AbrirAp(New ucRecibo(id), "")
            Case "numeropoliza"
                Dim id As Integer = pg.idPoliza

                AbrirAp(New ucPolizaSG(id), "")

        End Select


    End Sub


    Function ObtieneRecibos(FechaPago As Date) As List(Of vf_recibosextendidos)
        Dim intentos As Integer = 0


        ' Retries the whole query after any exception. The fourth failure raises `intentos` to 4,
        ' which is above 3, so the error is rethrown after four tries in all.
        Do While True
            Try
                ' Throws if no enumeration has the code TIPP.CTA, and that counts as one failed
                ' try.
                Dim q = (From x In bd.enumeraciones Where x.Codigo = "TIPP.CTA").First.idEnumeracion

                ' Keeps receipts with this payment type, a payment date, no FechaImpresionTalon
                ' and a negative total. The save sets FechaImpresionTalon, so receipts already
                ' processed drop out of later searches.
                Dim r = (From x In bd.vf_recibosextendidos Where x.idTipoPago = q And x.FechaPago.HasValue And x.FechaImpresionTalon.HasValue = False And x.TotalRecibo.Value < 0)

                Return (From x In r Where x.FechaPago = FechaPago).ToList


            Catch ex As Exception
                intentos += 1
                If intentos > 3 Then
                    Throw New Exception(ex.Message, ex)
                Else
                    Continue Do

                End If
            End Try

        Loop

    End Function


    Private Sub BtBuscar_Click(sender As Object, e As Windows.RoutedEventArgs)

        ObtieneRecibosAsync(bd, False)

    End Sub

    Private Sub ucRemesaRecibos_AntesGuardar(sender As Object, e As DevExpress.Xpf.Bars.ItemClickEventArgs, ByRef Cancelar As Boolean, ByRef MensajesError As Hashtable, EliminacionManual As Integer) Handles Me.AntesGuardar

        Dim transaccion As System.Data.Common.DbTransaction = Nothing
        Try
            ' Always cancels the standard save: this handler does its own saving, and every early
            ' exit below leaves nothing stored.
            Cancelar = True

            If gc.ItemsSource Is Nothing Then
                DXMessageBox.Show("No se ha seleccionado ningún recibo", "Atención")
                Exit Sub
            End If

            Dim lp As List(Of vf_recibosextendidos) = gc.ElementosSeleccionados.Cast(Of vf_recibosextendidos).ToList

            If lp.Count = 0 Then
                DXMessageBox.Show("No se ha seleccionado ningún recibo", "Atención")
                Exit Sub
            End If

            If lp.Any(Function(x) x.IBANCorrecto = False) Then
                DXMessageBox.Show("Ha seleccionado algún recibo cuya cuenta bancaria es incorrecta", "Atención")
                Exit Sub
            End If

            ' The date comes from the database server's clock and is used only to find an open
            ' fiscal year that contains it.
            Dim fechapago As Date = tsl5.bbdd.AhoraMysql(bd).Date

            Dim ejecontable = (From x In bd.ejercicioscontables Where x.FechaInicio <= fechapago And x.FechaFin >= fechapago And x.FechaCierre.HasValue = False).FirstOrDefault

            If ejecontable Is Nothing Then
                DXMessageBox.Show("No existe ningún ejercicio contable abierto para la fecha " + fechapago.ToString, "Atención")
                Exit Sub
            End If

            If teFechaTransferencia.EditValue Is Nothing Then
                DXMessageBox.Show("Indique la fecha de transferencia antes", "Atención")
                Exit Sub
            End If

            Dim FechaTransferencia As Date = teFechaTransferencia.EditValue

            Dim gf As New Microsoft.Win32.SaveFileDialog

            gf.FileName = "Extornos-" & FechaTransferencia.ToString("yyyyMMdd") & ".xml"

            ' ShowDialog returns a nullable Boolean; generation goes ahead only when the user
            ' confirms a file name.
            Dim resx As Boolean? = gf.ShowDialog()

            If resx Then

                If Not DXSplashScreen.IsActive Then DXSplashScreen.Show(Of SplashScreenJalberen)(startupLocation:=WindowStartupLocation.CenterScreen)
                DXSplashScreen.SetState("Generando fichero transferencia de extornos ...")
                Dim fechageneracion As Date = Now
                ' The generation counter is incremented and saved before any receipt is touched.
                ' From here to the final UPDATE the saves share one transaction, so a run that
                ' fails undoes them all. The new value numbers the PDF and is the key for the
                ' final UPDATE.
                Dim contadorGeneracion = (From x In bd.enumeraciones Where x.Codigo = "CONT.NUMGEN").First
                With contadorGeneracion
                    .ValorNumerico1 += 1
                End With

                If bd.Connection.State <> System.Data.ConnectionState.Open Then bd.Connection.Open()
                ' The transaction is begun on the context's own connection, so the SaveChanges
                ' calls that follow run inside it.
                transaccion = bd.Connection.BeginTransaction()
                bd.SaveChanges()

                For Each z As vf_recibosextendidos In lp

                    Dim rr = (From x In bd.recibos Where x.idRecibo = z.idRecibo).First

                    ' Stamping the receipt both marks it as processed and keeps it out of later
                    ' searches.
                    rr.FechaImpresionTalon = Date.Today

                Next

                bd.SaveChanges()

                ' The XML is written to disk before the file row is built, because the next step
                ' reads it back as bytes.
                GeneraCuaderno3414(lp, gf.FileName, FechaTransferencia)

                ' The grid is emptied at this point, so after a later failure the user has to
                ' search again.
                gc.ItemsSource = Nothing

                'Grabamos el fichero

                Dim fx As New ficheros

                With fx
                    .Descripcion = "TRANSFERENCIA EXTORNO RECIBOS SEG. GENERALES " & FechaTransferencia.ToString("dd/MM/yyyy")
                    .idTipo = (From X In bd.enumeraciones Where X.Codigo = "TIPFIC.SEPA3414").First.idEnumeracion
                    .NombreFichero = IO.Path.GetFileName(gf.FileName).Acortar(100)
                    .Fichero = IO.File.ReadAllBytes(gf.FileName)
                End With


                bd.ficheros.AddObject(fx)

                bd.SaveChanges()

                'Generamos informe de Pagos de extornos

                DXSplashScreen.SetState("Generando Pdf Autorización del pago ...")

                Dim lpag As New List(Of PagoExtorno)

                Dim pag As New PagoExtorno

                ' The PDF template gets a one-element list whose single PagoExtorno wraps every
                ' selected receipt. It also carries the counter value and the time this run
                ' started.
                pag.Pagos = lp

                lpag.Add(pag)

                With pag
                    .NumeroGeneracion = contadorGeneracion.ValorNumerico1
                    .FechaGeneracion = fechageneracion
                End With

                ' The PDF goes into the temporary folder under a name that does not exist yet, so
                ' an earlier PDF from the same day is kept.
                Dim FicheroPDF As String = tsl5.Utilidades.ObtieneFicheroNoExistente(Comun.RutaTemporal, "PagosExtornos-" & Now.ToString("yyyy-MM-dd"), "pdf")
                Dim idplantilla As Integer = (From x In bd.plantillas Where x.Codigo = "PAG.EXTORNOS").First.idPlantilla

                Dim l = bdGestionSeltefen.Informes.GeneraPDF(bd, idplantilla, lpag).ToArray

                IO.File.WriteAllBytes(FicheroPDF, l)


                ' The XML and the PDF are already on disk and the PDF is open before the commit,
                ' so a rollback in the catch does not remove them.
                Process.Start(FicheroPDF)

                ' Stamps a creation date on registrosactualizados rows with this run's generation
                ' number and none yet. It relies on the counter value saved above.
                bd.ExecuteStoreCommand("UPDATE registrosactualizados  SET FechaCreacion=Now() where FechaCreacion Is null and NumeroGeneracion={0};", contadorGeneracion.ValorNumerico1)
                transaccion.Commit()
                transaccion = Nothing
                bd.Connection.Close()

                If DXSplashScreen.IsActive Then DXSplashScreen.Close()

            End If


        Catch ex As Exception
            ' The transaction is left as Nothing until it begins and is set back to Nothing after
            ' the commit, so only a failure in between rolls back.
            If transaccion IsNot Nothing Then
                ' The rolled-back rows are dropped from the context, so a retry reads them as stored.
                bd.DeshaceTransaccion(transaccion)
            End If
            If DXSplashScreen.IsActive Then DXSplashScreen.Close()
            ErrorNoControladoAp(Me, ex)
            DXMessageBox.Show(ex.Message, "Error")
        End Try

    End Sub

    ''' <summary>
    ''' Builds the payer from enumeration values and one beneficiary per receipt, then has
    ''' tsl5.SEPA3414.Utilidades.GeneraXML write the file. Any error is rethrown with the same
    ''' message.
    ''' </summary>
    Private Sub GeneraCuaderno3414(Pagos As List(Of vf_recibosextendidos), FicheroXML As String, Fecha As Date)

        Try


            Dim ibanOrdenante As String = (From x In bd.enumeraciones Where x.Codigo = "DATEMP.IBANR").First.ValorAlfabetico1
            Dim banco As bancos = Nothing

            ' The bank is looked up only for IBANs starting with ES, using the four characters
            ' after the check digits. For example, ES7612345678… gives 1234. If no bank matches,
            ' the BIC stays unset.
            If ibanOrdenante.Substring(0, 2) = "ES" Then

                banco = (From x In bd.bancos Where x.Codigo = ibanOrdenante.Substring(4, 4)).FirstOrDefault

            End If

            Dim O As New tsl5.SEPA3414.Ordenante  'Datos del emisor

            O.IBAN = ibanOrdenante
            If banco IsNot Nothing Then O.BIC = banco.BIC
            O.CIF = (From x In bd.enumeraciones Where x.Codigo = "DATEMP.CIF").First.ValorAlfabeticoLargo
            O.DOMICILIO = (From x In bd.enumeraciones Where x.Codigo = "DATEMP.DOMICILIO").First.ValorAlfabeticoLargo
            O.CPO = (From x In bd.enumeraciones Where x.Codigo = "DATEMP.CPO").First.ValorAlfabeticoLargo
            O.NUMERO = ""
            O.CIUDAD = (From x In bd.enumeraciones Where x.Codigo = "DATEMP.POBLACION").First.ValorAlfabeticoLargo
            O.PAIS = "ES"
            O.NOMBRE = "SELTEFEN"


            O.ENELMISMODIA = True

            ' Loaded into memory, though the loop below never reads it.
            Dim companias = bd.companias.ToList


            Dim BE As New List(Of tsl5.SEPA3414.Beneficiario) 'Datos de los tomadores beneficiarios

            For Each x In Pagos

                Dim B As New tsl5.SEPA3414.Beneficiario

                With B
                    .BIC = ""
                    .CIF = x.CIFTomador
                    .NOMBRE = x.Tomador
                    .IBAN = x.IBAN
                    ' Receipt totals are negative, so the sign is flipped before rounding half
                    ' away from zero: -12.345 becomes 12.35.
                    .ImporteTransferencia = Math.Round(x.TotalRecibo.Value * -1, 2, MidpointRounding.AwayFromZero)
                    .IdentificacionPago = "EXTORNO-" & x.CodigoRecibo
                    .Proposito = ""

                End With


                BE.Add(B)

            Next


            Dim ahora As Date = tsl5.bbdd.AhoraMysql(bd)


            ' The chosen transfer date is passed for both date arguments.
            tsl5.SEPA3414.Utilidades.GeneraXML(O, BE, FicheroXML, Fecha, Fecha)


        Catch ex As Exception
            Throw New Exception(ex.Message, ex)
        End Try

    End Sub

    Public Async Sub ObtieneRecibosAsync(bd As bdGestionSeltefen.gestionseltefenEntities, Background As Boolean)

        Try
            Dim lista As New List(Of vf_recibosextendidos)
            Dim FechaInicio As Date = Date.MinValue

            ' The editor value is read here, on the UI thread, before any work is moved to a
            ' background task.
            FechaInicio = teFechaInicio.EditValue

            If Background Then

                ' For background loads the container is disabled while the query runs on a pool
                ' thread. The Finally block enables it again on both success and failure.
                ContenedorAplicacion.IsEnabled = False

                Await Task.Run(Sub() lista = ObtieneRecibos(FechaInicio))

            Else

                If Not DXSplashScreen.IsActive Then DXSplashScreen.Show(Of SplashScreenJalberen)(startupLocation:=WindowStartupLocation.CenterScreen)
                DXSplashScreen.SetState("Buscando Recibos ...")

                ' A foreground search runs synchronously behind the splash screen, which the
                ' Finally block closes.
                lista = ObtieneRecibos(FechaInicio)

            End If

            ' Both the grid and the control's DataContext take the same list object.
            gc.ItemsSource = lista
            DataContext = lista

        Catch ex As Exception
            If DXSplashScreen.IsActive Then DXSplashScreen.Close()
            DXMessageBox.Show(ex.Message, "Error")
        Finally
            ContenedorAplicacion.IsEnabled = True
            If DXSplashScreen.IsActive Then DXSplashScreen.Close()
        End Try

    End Sub

End Class
