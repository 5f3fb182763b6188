' Exports receipts and active policies from the management database to .xlsx files that Power BI
' can load. Each public routine opens its own data context, asks the user for a target file, shows
' a splash screen while it queries and writes, then confirms with a message box. The receipt
' export first takes a date range and agent from a dialog and narrows the query step by step. The
' policy export has no filter dialog and maps every column by hand. Both routines share one error
' path that logs the failure, closes any splash screen still open and shows the exception text.
Imports bdGestionSeltefen
Imports tsWPF

Partial Public Class ProcesosYListados
    ''' <summary>
    ''' Runs the receipt export: agent and date-range dialog, save dialog, filtered query,
    ''' conversion to ReciboPowerBI rows and Excel output. The Using block disposes the context on
    ''' success, on cancel and on error.
    ''' </summary>
    Public Shared Sub GeneraListadoRecibosPowerBI()
        Try
            Using ctx = gestionseltefenEntities.NuevoContextoCN(False, False, Nothing, True, Nothing)

            ' Agents are sorted by name so the dialog's agent list reads alphabetically.
            Dim lstAgentes = ctx.agentes.OrderBy(Function(x) x.Nombre).ToList

            Dim wdtInicial As New dxwIntervaloFechasAgente(lstAgentes, Nothing, Nothing, "Introduzca Datos")

            ' ShowDialog returns a nullable Boolean, and VB treats Nothing as False here, so
            ' cancelling or closing the dialog ends the routine without touching the database
            ' further.
            If wdtInicial.ShowDialog() Then
                Dim dlgSave As New Microsoft.Win32.SaveFileDialog()
                dlgSave.FileName = "ListadoRecibosPowerBI.xlsx"
                dlgSave.Filter = "Archivo xlsx|*.xlsx"
                dlgSave.DefaultExt = ".xlsx"

                If dlgSave.ShowDialog Then
                    ' The splash screen stays open until the file is written and must be closed on
                    ' every path, including the Catch below.
                    DevExpress.Xpf.Core.DXSplashScreen.Show(Of SplashScreenJalberen)()
                    DevExpress.Xpf.Core.DXSplashScreen.SetState("Rellenando excel ...")

                    ' The filters below are composed onto one queryable, so each active condition
                    ' is ANDed and only one query reaches the database.
                    Dim qry = ctx.recibos.AsQueryable

                    ' Both date bounds are inclusive. With only FechaInicial set, every receipt
                    ' dated on or after it is kept, with no upper limit.
                    If wdtInicial.FechaInicial.HasValue Then
                        qry = qry.Where(Function(x) x.FechaEfecto >= wdtInicial.FechaInicial.Value)
                    End If
                    If wdtInicial.FechaFinal.HasValue Then
                        qry = qry.Where(Function(x) x.FechaEfecto <= wdtInicial.FechaFinal.Value)
                    End If
                    ' An idAgente of zero or less means no agent filter, so receipts of all agents
                    ' are exported.
                    If wdtInicial.idAgente > 0 Then
                        qry = qry.Where(Function(x) x.idAgente = wdtInicial.idAgente)
                    End If

                    ' The filtered query goes to Obtiene_ve_recibos together with an empty string
                    ' and Nothing, and the rows it returns are what the export uses.
                    Dim recibosConsulta = ctx.Obtiene_ve_recibos(qry, "", Nothing)

                    ' ToList materialises the rows so that each one is built into a ReciboPowerBI
                    ' before the Excel writer enumerates them.
                    Dim liste = (From cns In recibosConsulta Select (New ReciboPowerBI(cns))).ToList

                    tsWPF.Utilidades.Varias.IEnumerableAExcel(liste, dlgSave.FileName)

                    ' The splash is closed before the confirmation so it does not hide the message
                    ' box.
                    DevExpress.Xpf.Core.DXSplashScreen.Close()

                    DevExpress.Xpf.Core.DXMessageBox.Show("Exportación realizada correctamente en el fichero " & dlgSave.FileName, "Atención")

                End If
            End If
            End Using
        Catch ex As Exception
            ' Errors are logged under a fixed routine name before the user is told.
            ErrorNoControladoAp("GeneraListadoRecibosParaPowerBI", ex)
            ' The failure may occur before the splash was shown, for example while loading agents,
            ' so it is closed only if active.
            If DevExpress.Xpf.Core.DXSplashScreen.IsActive Then
                DevExpress.Xpf.Core.DXSplashScreen.Close()
            End If
            DevExpress.Xpf.Core.DXMessageBox.Show(ex.Message, "Error")
        End Try
    End Sub
    ''' <summary>
    ''' Runs the policy export. It asks only for a file name and exports every policy without a
    ''' FechaBaja.
    ''' </summary>
    Public Shared Sub GeneraListadoPolizasPowerBI()
        Try
            Using ctx = gestionseltefenEntities.NuevoContextoCN(False, False, Nothing, True, Nothing)

            Dim dlgSave As New Microsoft.Win32.SaveFileDialog()
            dlgSave.FileName = "ListadoPolizasPowerBI.xlsx"
            dlgSave.Filter = "Archivo xlsx|*.xlsx"
            dlgSave.DefaultExt = ".xlsx"

            If dlgSave.ShowDialog Then
                DevExpress.Xpf.Core.DXSplashScreen.Show(Of SplashScreenJalberen)()
                DevExpress.Xpf.Core.DXSplashScreen.SetState("Rellenando excel ...")

                ' Only policies with no FechaBaja are taken, so FechaBaja, and most likely
                ' CausaBaja, come out empty in every exported row.
                Dim qryPolizasVF = From item In ctx.vf_polizasextendidas Where item.FechaBaja.HasValue = False Select item


                ' The query runs here, so the projection below runs in memory over plain objects.
                Dim list = qryPolizasVF.ToList


                ' Año and Mes are split out of FechaEfecto for Power BI grouping. An effect date
                ' in March gives Mes 3 and that date's year as Año. The full FechaEfecto is still
                ' exported alongside them.
                Dim lista = (From li In list
                             Select New PolizaPowerBI With {
                                 .NumeroPropuesta = li.idPoliza,
                                 .Poliza = li.NumeroPoliza,
                                 .Suplemento = li.NumeroSuplemento_String,
                                 .CIFTomador = li.CIFTomador,
                                 .Tomador = li.Tomador,
                                 .CPO_Tomador = li.CodigoPostalTomador,
                                 .DireccionTomador = li.DireccionTomador,
                                 .PoblacionTomador = li.PoblacionTomador,
                                 .ProvinciaTomador = li.ProvinciaTomador,
                                 .FechaNacimientoTomador = li.FechaNacimientoTomador,
                                 .EdadTomador = li.EdadTomador,
                                 .IBAN = li.IBAN,
                                 .Compania = li.Compania,
                                 .Agente = li.Agente,
                                 .SubAgente = li.SubAgente,
                                 .Ramo = li.Ramo,
                                 .Año = li.FechaEfecto.Year,
                                 .Mes = li.FechaEfecto.Month,
                                 .FechaAlta = li.FechaAlta,
                                 .TlfTomador1 = li.Telefono1Tomador,
                                 .TlfTomador2 = li.Telefono2Tomador,
                                 .EmailTomador = li.EmailTomador,
                                 .BienesAsegurados = li.BienesAsegurados,
                                 .Matricula = li.Matricula,
                                 .FechaBaja = li.FechaBaja,
                                  .CausaBaja = li.CausaBaja,
                                .CiaNumeroPoliza = li.CiaNumeroPoliza,
                                .FechaEfecto = li.FechaEfecto,
                                .idRamo = li.idRamo,
                                .idSubagente = li.idSubAgente,
                                .idTipoCobro = li.idTipoCobro,
                                .NumeroSuplemento = li.NumeroSuplemento,
                                .idCausaBaja = li.idCausaBaja,
                                .FechaIncorporacionPropuesta = li.FechaIncorporacionPropuesta,
                                .RechazoSuplemento = li.RechazoSuplemento,
                                .idMultitarificador = li.idMultitarificador,
                                .Coberturas = li.Coberturas,
                                .Garantias = li.Garantias,
                                .Observaciones = li.Observaciones,
                                .idTipoPago = li.idTipoPago,
                                .FechaMandato = li.FechaMandato,
                                .NumeroDirectorio = li.NumeroDirectorio,
                                .DescripcionSuplemento = li.DescripcionSuplemento,
                                .idDuracion = li.idDuracion,
                                .idSituacion = li.idSituacion,
                                .idFicheroPresupuesto = li.idFicheroPresupuesto,
                                .FechaAceptacionPresupuesto = li.FechaAceptacionPresupuesto,
                                .idOrigenPresupuesto = li.idOrigenPresupuesto,
                                .ReferenciaSeltefen = li.ReferenciaSeltefen,
                                .CodigoCia = li.CodigoCia,
                                .PlazoRetornoComision = li.PlazoRetornoComision,
                                .FamiliaRamo = li.FamiliaRamo,
                                .TipoPago = li.TipoPago,
                                .CodigoAgente = li.CodigoAgente,
                                .CodigoSubAgente = li.CodigoSubAgente,
                                .DocumentosPendientesSubir = li.DocumentosPendientesSubir,
                                .DocumentosPendientesComprobar = li.DocumentosPendientesComprobar
            }).ToList

                ' Writes the projected list to the chosen path.
                tsWPF.Utilidades.Varias.IEnumerableAExcel(lista, dlgSave.FileName)

                DevExpress.Xpf.Core.DXSplashScreen.Close()

                DevExpress.Xpf.Core.DXMessageBox.Show("Exportación realizada correctamente en el fichero " & dlgSave.FileName, "Atención")
            End If
            End Using

        Catch ex As Exception
            ' Same error handling as the receipt export: log, close any open splash, then show the
            ' exception message.
            ErrorNoControladoAp("GeneraListadoPolizasPowerBI", ex)
            If DevExpress.Xpf.Core.DXSplashScreen.IsActive Then
                DevExpress.Xpf.Core.DXSplashScreen.Close()
            End If
            DevExpress.Xpf.Core.DXMessageBox.Show(ex.Message, "Error")
        End Try
    End Sub


End Class
