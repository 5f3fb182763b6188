' Checks the receipt being edited (ra) before it is saved, gathering every broken rule into a
' Hashtable keyed by "Almacenar-..." codes and handing it back through MensajesError with Cancelar
' set. Rules compare ra with the stored row read through a separate context, and some ask the user
' Yes/No questions that either add an error or set flags for the work done after validation. With
' no errors, the handler may undo the billing, sets GenerarAsientoPagoCIA, stamps user and
' modification time, and creates agent regularizations. A splash screen is then shown; the Finally
' block closes it only when the save is cancelled, and it always disposes the context.
#Region "Imports..."
Imports tsWPF.Comun
Imports tsWPF.ClasesComunes
Imports DevExpress.Xpf.Grid
Imports System.Data.Objects
Imports tsWPF
Imports bdGestionSeltefen
Imports tsl5
Imports tsl5.Extensiones
Imports tsl5.bbdd
Imports tsl5.tsInformes
Imports DevExpress.Xpf.Core
Imports System.Windows
Imports tsZIP
Imports System.Linq.Dynamic
Imports System.Windows.Markup
Imports DevExpress.Xpf.Printing
Imports System.Data
Imports DevExpress.XtraPrinting
Imports DevExpress.XtraPrintingLinks
Imports System.Windows.Media.Animation
Imports tsPDFUtils
Imports DevExpress.XtraEditors.Repository
Imports tsl5.tsInformesControles
Imports System.Windows.Threading
Imports System.Drawing
Imports tsl5.bbdd.pkiDocumentos
Imports ProcesosEIAC_V6.Utilidades
Imports DevExpress.Xpf.Docking
Imports System.Windows.Controls
Imports ProcesosEIAC_V6
Imports DevExpress.Xpf.DocumentViewer
Imports DevExpress.Mvvm.UI.Interactivity
Imports DevExpress.Mvvm
Imports System.Linq.Expressions
Imports DevExpress.Xpf.Core.DXBinding
#End Region


Partial Public Class ucRecibo
    Inherits tsWPF.tsUserControl
    Implements IComponentConnector

#Region "Almacenar"
    Private Sub apCL_AntesGuardar(sender As Object, e As DevExpress.Xpf.Bars.ItemClickEventArgs, ByRef Cancelar As Boolean, ByRef MensajesError As System.Collections.Hashtable, OpcionGuardado As Integer) Handles Me.AntesGuardar
        Dim contexto As gestionseltefenEntities = Nothing
        Try
            Dim msjint As New Collections.Hashtable
            ' These enumeration ids are looked up by code with First, so a missing code throws and
            ' ends up in the Catch as an "Almacenar-Varios" error with Cancelar set.
            Dim idTipoPagoBanco As Integer = bd.enumeraciones.First(Function(x) x.Codigo = "TIPP.BA").idEnumeracion
            Dim idTipoPagoCia As Integer = bd.enumeraciones.First(Function(x) x.Codigo = "TIPP.CIA").idEnumeracion
            Dim idTipoPagoFAE As Integer = bd.enumeraciones.First(Function(x) x.Codigo = "TIPP.FAE").idEnumeracion
            Dim idPersonal As Integer = bd.enumeraciones.First(Function(x) x.Codigo = "TIPP.PE").idEnumeracion
            Dim reciboGuardado As recibos = Nothing

            ' reciboGuardado is read through this separate context and serves as the stored state that the
            ' edited ra is compared against.
            contexto = gestionseltefenEntities.NuevoContexto

            ' In edit mode First throws if the row is gone, which also cancels the save through
            ' the Catch.
            If Estado = EstadosAplicacion.Edicion Then
                ' Set only when editing, so on a new receipt every rule that depends on reciboGuardado is
                ' skipped.
                reciboGuardado = contexto.recibos.First(Function(x) x.idRecibo = ra.idRecibo)
            End If

            ' A bank payment type needs an IBAN; other payment types accept an empty one.
            If ra.idTipoPago = idTipoPagoBanco Then
                If ra.IBAN.NothingAVacio = "" Then
                    msjint.Add("Almacenar-IBAN", "IBAN Obligatorio con tipo de pago bancario.")
                End If
            End If

            ' Only the date parts are compared, so an effect date later on the same day as the
            ' maturity date still passes.
            If ra.FechaEfecto.Date > ra.FechaVencimiento.Date Then
                msjint.Add("Almacenar-FechaEfecto", "La fecha de efecto no puede ser mayor que la de vencimiento.")
            End If

            ' Superusers skip both checks, so they can save receipts whose agent or subagent
            ' already has a FechaBaja.
            If Not ModoSuperUsuario AndAlso ra.agentes.FechaBaja IsNot Nothing Then
                msjint.Add("Almacenar-AgenteBaja", "El agente está dado de baja")
            End If
            ' The subagent is only checked when one is assigned, so a receipt without one never
            ' fails here.
            If Not ModoSuperUsuario AndAlso ra.idSubagente IsNot Nothing AndAlso ra.subagentes.FechaBaja IsNot Nothing Then
                msjint.Add("Almacenar-SubAgenteBaja", "El Subagente está dado de baja")
            End If

            ' Both dates must be present to compare; a missing payment date gives no error here,
            ' while a missing reception date is caught by the next rule.
            If ra.FechaRecepcionCia IsNot Nothing AndAlso ra.FechaPago IsNot Nothing AndAlso ra.FechaRecepcionCia > ra.FechaPago Then
                msjint.Add("Almacenar-RecepcionMenorPago", "La fecha de recepción de compañía tiene que ser anterior a la fecha de pago")
            End If

            'Validación fecha de recepción obligatoria al generar recibo de salud 9/03/2021
            If ra.FechaRecepcionCia Is Nothing Then
                msjint.Add("Almacenar-RecepcionObligatoria", "La fecha de recepción de compañía es obligatoria")
            End If
            ' The policy's company receipt date is also required, so a receipt on a policy without
            ' it cannot be saved whatever its own dates are.
            If ra.polizassg.FechaReciboCompania Is Nothing Then
                msjint.Add("Almacenar-FechaReciboCompania", "La fecha de recibo de compañía de la póliza es obligatoria")
            End If

            ' A cancellation date and a payment date cannot coexist, whatever the payment type.
            If ra.FechaPago IsNot Nothing AndAlso ra.FechaBaja IsNot Nothing Then
                msjint.Add("Almacenar-FechaPagoyBaja", "El recibo no puede tener fecha de baja y de pago al mismo tiempo")
            End If


            '27/12/2024: Validación de fecha de pago y de devolucion al mismo tiempo
            If ra.idTipoPago = idTipoPagoBanco AndAlso ra.FechaPago IsNot Nothing AndAlso ra.FechaDevolucionBanco IsNot Nothing Then
                ' Limited to the bank payment type; other types may carry both a payment date and
                ' a bank return date.
                msjint.Add("Almacenar-FechaPagoyDevolucion", "El recibo de tipo de pago 'BANCO' no puede tener fecha de pago y de devolucion al mismo tiempo ")

            End If


            '19/11/2021: Si se está devolviendo hay que estar seguro de que está facturado
            If ra.FechaDevolucionBanco IsNot Nothing AndAlso ra.FechaFacturacion Is Nothing Then
                ' A bank return date needs a billing date, regardless of the payment type.
                msjint.Add("Almacenar-FechaDevueltoSinFacturar", "El recibo no puede estar devuelto sin estar antes facturado")
            End If

            ' The code is rebuilt on every save as company code, a slash and the receipt number,
            ' e.g. "C1" and "123" give "C1/123"; the duplicate check below excludes the receipt's
            ' own idRecibo.
            ra.CodigoRecibo = ra.polizassg.companias.Codigo & "/" & ra.NumeroRecibo
            'Comprobación de que el recibo no exista previamente....
            If contexto.recibos.Any(Function(x) x.CodigoRecibo = ra.CodigoRecibo AndAlso x.idRecibo <> ra.idRecibo) Then
                msjint.Add("Almacenar-ReciboYaExistente", "Recibo ya existente")
            End If


            ' Cause and date must come together: a cause without a date, or a date without a
            ' cause, is rejected. Later rules rely on FechaBaja implying idCausaBaja.
            If (ra.idCausaBaja IsNot Nothing AndAlso ra.FechaBaja Is Nothing) OrElse
               (ra.idCausaBaja Is Nothing AndAlso ra.FechaBaja IsNot Nothing) Then
                msjint.Add("Almacenar-Baja", "Si tiene fecha de baja tiene que especificar la causa y viceversa")
            End If
            If (ra.idCausaDevolucion IsNot Nothing AndAlso ra.FechaDevolucionBanco Is Nothing) OrElse
               (ra.idCausaDevolucion Is Nothing AndAlso ra.FechaDevolucionBanco IsNot Nothing) Then
                msjint.Add("Almacenar-Devolucion", "Si tiene fecha de devolución tiene que especificar la causa y viceversa")
            End If

            'Si estoy liquidado no puedo dar de baja ni un recibo.....
            Dim idBajaPagada As Integer = bd.enumeraciones.First(Function(x) x.Codigo = "CABA.PGO").idEnumeracion

            ' Applies only to a stored receipt already liquidated to the company and not yet
            ' cancelled, now being given a cancellation cause; only the CABA.DES and CABA.PGO
            ' causes pass.
            If Not ModoSuperUsuario AndAlso reciboGuardado IsNot Nothing AndAlso reciboGuardado.FechaAsientoLiquidacionCia IsNot Nothing AndAlso reciboGuardado.FechaBaja Is Nothing AndAlso ra.idCausaBaja IsNot Nothing Then
                Dim idBajaDescobro As Integer = bd.enumeraciones.First(Function(x) x.Codigo = "CABA.DES").idEnumeracion
                If ra.idCausaBaja = idBajaDescobro OrElse ra.idCausaBaja = idBajaPagada Then
                    'Puede darse de baja
                Else
                    msjint.Add("Almacenar-LiquidadoACIA", "RECIBO LIQUIDADO. Sólo se puede dar de baja por descobro o pagado en cía si ya fue liquidado a la compañía")
                End If
            End If

            ' Same situation for a receipt already returned to the company, but here only the
            ' CABA.PGO cause is accepted.
            If Not ModoSuperUsuario AndAlso reciboGuardado IsNot Nothing AndAlso reciboGuardado.FechaAsientoDevueltoCia IsNot Nothing AndAlso reciboGuardado.FechaBaja Is Nothing AndAlso ra.idCausaBaja IsNot Nothing Then
                'Puede darse de baja
                If ra.idCausaBaja = idBajaPagada Then
                Else
                    msjint.Add("Almacenar-DevueltoACIA", "RECIBO LIQUIDADO. Sólo se puede dar de baja por pagado en cía si ya fue liquidado a la compañía")
                End If
            End If

            ' The policy holder is re-read through contexto; both conditions are evaluated because
            ' Or does not short-circuit.
            If ra.idTipoPago = idPersonal Then
                Dim tomador As entidades = contexto.entidades.FirstOrDefault(Function(x) x.idEntidad = ra.polizassg.Tomador.idEntidad)
                If tomador.VIP = False Or tomador.CuentaContable.NothingAVacio() = "" Then
                    msjint.Add("Almacenar-TieneQueSerVip", "Para poder utilizar el tipo de pago personal, el tomador debe ser VIP y tener cuenta contable")
                End If
            End If

            '27/06/2023: Validación tipos de pago esperado por el ramo
            If ra.idTipoPago IsNot Nothing Then
                ' The payment type's ValorAlfabeticoLargo holds a comma list of branch codes where
                ' that type is refused, e.g. "A,B" blocks branches "A" and "B".
                Dim ramoCodigo As String = ra.polizassg.ramos.Codigo
                Dim ramosNoPermitidos() As String = bd.enumeraciones.First(Function(x) x.idEnumeracion = ra.idTipoPago.Value).ValorAlfabeticoLargo.NothingAVacio.Split(",")
                If ramosNoPermitidos.Contains(ramoCodigo) Then
                    ' Receipt types whose enumeration has ValorNumerico1 = 1 are exempt from the
                    ' branch restriction.
                    If bd.enumeraciones.First(Function(x) x.idEnumeracion = ra.idTipo).ValorNumerico1 <> 1 Then 'Válido para Pago Bancario y Recibo CUENTA DE AGENTE,  Ref INC000001023240
                        Dim crearAviso As Boolean = True
                        ' Non-superusers always get the error; a superuser gets it only by
                        ' answering No to the question.
                        If ModoSuperUsuario Then crearAviso = DXMessageBox.Show("El tipo de pago seleccionado no está permitido para este ramo. ¿Desea continuar de todos modos?", "Atención", MessageBoxButton.YesNo) = MessageBoxResult.No
                        If crearAviso Then
                            msjint.Add("Almacenar-TipoPagoNoPermitido", "El tipo de pago seleccionado no está permitido para este ramo")
                        End If

                    End If
                End If
            End If


            Dim idAgenteGZ As Integer = bd.agentes.First(Function(x) x.Codigo = "1").idAgente
            Dim idAgenteADM As Integer = bd.agentes.First(Function(x) x.Codigo = "2").idAgente
            Dim CambiarAgente As Boolean = False
            ' Runs only when no error has been found yet, the agent changed, the stored agent is
            ' not the one coded "1" or "2", and the receipt has agent liquidations.
            If msjint.Count = 0 AndAlso reciboGuardado IsNot Nothing AndAlso
                (reciboGuardado.idAgente.Value <> ra.idAgente.Value AndAlso
                 reciboGuardado.idAgente.Value <> idAgenteGZ AndAlso
                 reciboGuardado.idAgente.Value <> idAgenteADM AndAlso ra.liquidacionesagenterecibos.Any
                ) Then
                ' An existing regularization for this receipt decides the path: pending (no
                ' idLiquidacionAgente) offers to move it to the new agent, one already linked to a
                ' liquidation adds neither a question nor an error, and none at all offers a new
                ' change-of-agent regularization.
                Dim rpa = bd.regularizacionespagosagentes.FirstOrDefault(Function(x) x.idRecibo = CType(ra.idRecibo, Integer?))
                If rpa IsNot Nothing Then
                    If rpa.idLiquidacionAgente Is Nothing Then
                        If DXMessageBox.Show("Atención, el recibo ya fue regularizado al agente anterior y está pendiente de descontarlo. ¿Desea cambiar la regularización del agente anterior al nuevo agente?", "Atención", MessageBoxButton.YesNo) = MessageBoxResult.Yes Then
                            ' Only the object loaded through bd is changed here; nothing in this
                            ' handler saves bd.
                            rpa.idAgente = ra.idAgente

                        Else
                            msjint.Add("Almacenar-AgenteNoModificable", "RECIBO LIQUIDADO AL AGENTE. No se puede cambiar el agente")
                        End If

                    End If
                Else
                    If DXMessageBox.Show("Atención, el recibo ya fue liquidado al agente anterior. ¿Desea regularizar la liquidación del agente anterior y volver a liquidarla al nuevo agente?", "Atención", MessageBoxButton.YesNo) = MessageBoxResult.Yes Then
                        ' Setting this flag creates the change-of-agent regularization after
                        ' validation and keeps the next descobro rule from running.
                        CambiarAgente = True
                    Else
                        msjint.Add("Almacenar-AgenteNoModificable", "RECIBO LIQUIDADO AL AGENTE. No se puede cambiar el agente")
                    End If
                End If

            End If

            ' Removing the cancellation date from a receipt that is in a company liquidation of
            ' type TIPLIQ.DEVUELTO is blocked, except for a superuser who confirms.
            If msjint.Count = 0 AndAlso reciboGuardado IsNot Nothing AndAlso
                reciboGuardado.FechaBaja IsNot Nothing AndAlso
                ra.FechaBaja Is Nothing AndAlso
                ra.liquidacionescompaniasrecibos.Any(Function(x) x.liquidacionescompanias.enumeraciones.Codigo = "TIPLIQ.DEVUELTO") Then
                If ModoSuperUsuario Then
                    If DXMessageBox.Show("Atención, el recibo ya fue devuelto a la compañía ¿Está seguro de querer quitarle la fecha de baja?", "Atención", MessageBoxButton.YesNo) = MessageBoxResult.No Then
                        msjint.Add("Almacenar-BajaDevuelto", "RECIBO DEVUELTO A CIA. No se puede quitar la fecha de baja")
                    End If
                Else
                    msjint.Add("Almacenar-BajaDevuelto", "RECIBO DEVUELTO A CIA. No se puede quitar la fecha de baja")
                End If

            End If
            Dim CrearRegularizacionParaPagoAgente As Boolean = False
            Dim noEsBajaPagada As Boolean?
            If msjint.Count = 0 AndAlso Not CambiarAgente AndAlso ra.FechaBaja IsNot Nothing Then
                noEsBajaPagada = ra.idCausaBaja <> idBajaPagada
            Else
                noEsBajaPagada = False 'False
            End If

            ' Since noEsBajaPagada requires an empty msjint, this "Almacenar-AgenteNoModificable"
            ' can never clash with the same key added above, which would make Hashtable.Add throw.
            If (noEsBajaPagada AndAlso ra.liquidacionesagenterecibos.Any(Function(x) x.liquidacionesagentes.enumeraciones.Codigo = "TIPLIQAG.LIQUIDACION")) AndAlso
                Not ra.regularizacionespagosagentes.Any Then
                If DXMessageBox.Show("Atención, el recibo ya fue liquidado al agente. ¿Desea regularizar la liquidación del agente?", "Atención", MessageBoxButton.YesNo) = MessageBoxResult.Yes Then
                    CrearRegularizacionParaPagoAgente = True
                Else
                    msjint.Add("Almacenar-AgenteNoModificable", "RECIBO LIQUIDADO AL AGENTE. No se puede cambiar el agente")

                End If

            End If

            '04/04/2025: Comprobar recibos que generan factura electrónica para dar aviso de que ya están generados
            'También comprobar que no sea el superusuario para poder modificar el recibo.
            Dim idTipoPagoAgente As Integer = bd.enumeraciones.First(Function(x) x.Codigo = "TIPP.AG").idEnumeracion

            If reciboGuardado IsNot Nothing Then
                ' Superusers skip this check, so only they reach the unbilling step after
                ' validation.
                If reciboGuardado.FechaFacturacion IsNot Nothing AndAlso Not ModoSuperUsuario Then
                    Dim idFacCIA As Integer = bd.enumeraciones.First(Function(x) x.Codigo = "TIPP.CIA").idEnumeracion
                    Dim idFaE As Integer = bd.enumeraciones.First(Function(x) x.Codigo = "TIPP.FAE").idEnumeracion
                    ' The payment type now on ra, when it differs from the stored one: a billed receipt already CIA or FAE
                    ' can still be saved (its payment date then makes its entry, see DespuesGuardar). A superuser may
                    ' move it, and the billing is then undone below.
                    If reciboGuardado.idTipoPago <> ra.idTipoPago AndAlso (ra.idTipoPago = idFacCIA Or ra.idTipoPago = idFaE) Then
                        msjint.Add("Almacenar-TipoPagoErroneo", "No se puede cambiar el tipo de pago a CIA o Factura Electrónica si ya está facturado")
                    End If

                End If

                'Ocultamos el error si tiene su fecha de pago borrada y generará el asiento a su agente.
                Dim cuentafechapagoag As Boolean? = If(ModoSuperUsuario, False, Not (reciboGuardado.idTipoPago = idTipoPagoAgente AndAlso reciboGuardado.FechaPago IsNot Nothing))
                ' Raised when an agent-paid receipt carries a payment date it did not have stored
                ' as agent-paid.
                If ra.FechaPago IsNot Nothing AndAlso cuentafechapagoag AndAlso idTipoPagoAgente = ra.idTipoPago Then
                    msjint.Add("Almacenar-FechaPagoAG", "La fecha de pago se pondrá automáticamente por la noche y se generará entonces el apunte. Quite la fecha de pago")
                End If
            Else
                ' Reached without a stored receipt, i.e. when adding; superusers may enter the
                ' payment date directly.
                If Not ModoSuperUsuario Then
                    If idTipoPagoAgente = ra.idTipoPago AndAlso ra.FechaPago IsNot Nothing Then
                        If Estado = EstadosAplicacion.Edicion Then
                            reciboGuardado = contexto.recibos.First(Function(x) x.idRecibo = ra.idRecibo)
                            If reciboGuardado.FechaPago Is Nothing Then
                                msjint.Add("Almacenar-FechaPagoAG", "La fecha de pago se pondrá automáticamente por la noche y se generará entonces el apunte. Quite la fecha de pago")
                            End If
                        Else
                            ' A new agent-paid receipt may not be created with a payment date.
                            msjint.Add("Almacenar-FechaPagoAG", "La fecha de pago se pondrá automáticamente por la noche y se generará entonces el apunte. Quite la fecha de pago")
                        End If
                    End If
                End If
            End If

            ' The whole collection replaces MensajesError and the save is cancelled; none of the
            ' steps below run.
            If msjint.Count > 0 Then
                MensajesError = msjint
                Cancelar = True
            Else
                If reciboGuardado IsNot Nothing AndAlso
                    (reciboGuardado.idTipoPago <> idTipoPagoFAE AndAlso reciboGuardado.idTipoPago <> idTipoPagoCia) AndAlso
                    (ra.idTipoPago = idTipoPagoCia OrElse ra.idTipoPago = idTipoPagoFAE) AndAlso
                    reciboGuardado.FechaFacturacion IsNot Nothing Then
                    Dim recibosDesfacturar As List(Of vf_recibosextendidos) = contexto.vf_recibosextendidos.Where(Function(x) x.idRecibo = reciboGuardado.idRecibo).ToList
                    ucFacturacionRecibos.GeneraAsientoFacturacion(contexto, recibosDesfacturar, Nothing, True, "DESFACREC")
                    ra.FechaFacturacion = Nothing
                End If

                ' True only for an edited receipt of type CIA or FAE that gets a payment date now
                ' and had none stored; new receipts leave it False.
                Me.GenerarAsientoPagoCIA = reciboGuardado IsNot Nothing AndAlso reciboGuardado.FechaPago Is Nothing AndAlso ra.FechaPago IsNot Nothing AndAlso (ra.idTipoPago = idTipoPagoFAE OrElse ra.idTipoPago = idTipoPagoCia)

                ' The creating user is recorded only on add; the modification time is refreshed on
                ' every save and taken through bd.
                If Estado = EstadosAplicacion.Adicion Then ra.idUsuario = bdGestionSeltefen.Utilidades.dsc.idUsuario
                ra.FechaModificacion = bbdd.AhoraMysql(bd)

                If CambiarAgente Then
                    'Creo la regularización de cambio de agente...
                    Dim rpa = ra.regularizacionespagosagentes.FirstOrDefault(Function(x) x.idRecibo = CType(reciboGuardado.idRecibo, Integer?))
                    If rpa Is Nothing Then
                        rpa = New regularizacionespagosagentes
                        contexto.regularizacionespagosagentes.AddObject(rpa)
                    End If
                    With rpa
                        .idRecibo = ra.idRecibo
                        ' Uses the stored commission and stored agent, so the amount goes back on
                        ' the previous agent's account.
                        .Importe = reciboGuardado.ComisionAgente.Value
                        .idLiquidacionARRelacionada = Nothing
                        .Tipo = 4
                        .Concepto = "RECIBO " & ra.CodigoRecibo & " CAMBIADO DE AGENTE"
                        .FechaCreacion = bbdd.AhoraMysql(bd)
                        .idAgente = reciboGuardado.idAgente
                    End With
                    contexto.SaveChanges()

                End If
                If CrearRegularizacionParaPagoAgente Then
                    ' Added to bd instead of contexto, so it is not written by contexto and is
                    ' left for the main save to store together with ra.
                    Dim rpa As New regularizacionespagosagentes
                    With rpa
                        .idRecibo = ra.idRecibo
                        .Importe = ra.ComisionAgente.Value
                        .idLiquidacionARRelacionada = Nothing
                        .Tipo = RegularizacionesAgentesTipos.DEVOLUCION_PAGO
                        .Concepto = "RECIBO " & ra.CodigoRecibo & " DESCOBRO DESDE EL RECIBO"
                        .FechaCreacion = bbdd.AhoraMysql(bd)
                        .idAgente = ra.idAgente
                    End With
                    bd.regularizacionespagosagentes.AddObject(rpa)

                End If
            End If


            ' The splash is opened for every outcome that reaches this point; the Finally closes
            ' it again only when Cancelar is True, so it stays up just for a save that goes ahead.
            If Not DXSplashScreen.IsActive Then
                DXSplashScreen.Show(Of SplashScreenJalberen)(
               WindowStartupLocation.CenterScreen)
            End If
            DXSplashScreen.SetState("Guardando cambios, por favor espere ...")

        Catch ex As Exception

            ' MensajesError may still be Nothing here; the "Almacenar-Varios" key is used nowhere
            ' else, so adding it to an existing table does not collide.
            If MensajesError Is Nothing Then MensajesError = New Collections.Hashtable
            MensajesError.Add("Almacenar-Varios", ex.Message)
            Cancelar = True

            FuncionesDinamicas.ErrorNoControladoAp(Me, ex)
        Finally
            ' Also runs after an exception, since the Catch sets Cancelar.
            If DXSplashScreen.IsActive And Cancelar Then
                DXSplashScreen.Close()
            End If
            ' Disposing here covers every path; the change-of-agent regularization was already
            ' saved through this context.
            If contexto IsNot Nothing Then contexto.Dispose()
        End Try

    End Sub

#End Region
End Class
