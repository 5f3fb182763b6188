Imports bdGestionSeltefen
Imports tsWPF.Comun

Partial Public Class ucRecibo
    Inherits tsWPF.tsUserControl

    ' Opens the change-log snapshot _idlog (read-only: ObtienePermisos denies changes with a log), else the receipt
    ' _idRecibo, else (or with FuerzaNuevo) a new receipt, of the policy _idPoliza when given, with its agent and payment.
    Public Overrides Function EstableceDCPrincipal(Optional Background As Boolean = False, Optional FuerzaNuevo As Boolean = False, Optional Refrescar As Boolean = False) As EstadosAplicacion
        Dim Resultado As EstadosAplicacion = EstadosAplicacion.Edicion
        If _idlog.HasValue Then
            Dim lg As logs = bd.logs.First(Function(x) x.idLog = _idlog.Value)
            ra = tsl5.Utilidades.deserializar(lg.LogXML, GetType(recibos))
        ElseIf FuerzaNuevo OrElse Not _idRecibo.HasValue Then
            _idRecibo = Nothing
            ra = New recibos
            If _idPoliza.HasValue Then
                Dim poliza As polizassg = bd.polizassg.First(Function(x) x.idPoliza = _idPoliza.Value)
                With ra
                    .polizassg = poliza
                    .idPoliza = poliza.idPoliza
                    .agentes = poliza.agentes
                    .idAgente = poliza.idAgente
                    .subagentes = poliza.subagentes
                    .idSubagente = poliza.idSubAgente
                    .idTipoPago = poliza.idTipoPago
                    .IBAN = poliza.IBAN
                End With
            End If
            Resultado = EstadosAplicacion.Nuevo
        Else
            ra = bd.recibos.First(Function(x) x.idRecibo = _idRecibo.Value)
        End If

        Me.DataContext = ra
        ' A change-log snapshot carries no notes (XmlIgnore): it shows the receipt's notes as stored.
        gcGestiones.ItemsSource = If(_idlog.HasValue, bd.gestionesrecibos.Where(Function(x) x.idRecibo = ra.idRecibo).ToList, ra.gestionesrecibos)
        gcAsegurados.ItemsSource = ra.polizassg?.entidadespolizas.Where(Function(x) Not x.EsTomador).ToList
        gcMensajes.ItemsSource = bd.mensajes.Where(Function(x) x.Aplicacion = "RECIBOS" AndAlso x.idAplicacion = ra.idRecibo).ToList
        gcLiquidacionesCia.ItemsSource = ra.liquidacionescompaniasrecibos
        gcLiquidacionesAgente.ItemsSource = ra.liquidacionesagenterecibos
        gcRegularizacionesAgente.ItemsSource = ra.regularizacionespagosagentes
        gcLogs.ItemsSource = bd.logs.Where(Function(x) x.id = ra.idRecibo AndAlso x.Tabla = "RECIBOS").ToList
        ' The insurer's rates for the policy's line (or company-wide) in force at the receipt's effect date, from which
        ' RecalculaDatosEconomicos takes its commission, and the policy's claims.
        Dim p As polizassg = ra.polizassg
        gcComisiones.ItemsSource = If(p Is Nothing, Nothing, bd.comisionescompanias.Where(Function(x) x.idCompania = p.idCompania AndAlso (x.idRamo Is Nothing OrElse x.idRamo = p.idRamo) AndAlso
            (x.FechaInicioCampana Is Nothing OrElse x.FechaInicioCampana <= ra.FechaEfecto) AndAlso (x.FechaFinCampana Is Nothing OrElse x.FechaFinCampana >= ra.FechaEfecto)).ToList)
        gcSiniestro.ItemsSource = bd.siniestros.Where(Function(x) x.idPoliza = ra.idPoliza).ToList
        Return Resultado
    End Function

End Class
