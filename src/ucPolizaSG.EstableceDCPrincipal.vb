Imports bdGestionSeltefen
Imports tsWPF.Comun

Partial Public Class ucPolizaSG
    Inherits tsWPF.tsUserControl

    ' Opens the change-log snapshot _idLog (read-only), else the policy _idPoliza, else a new supplement of the policy
    ' _idPolizaSuplemento, else (or with FuerzaNuevo) a new policy. _idPoliza is checked before _idPolizaSuplemento
    ' because DespuesGuardar sets it to the saved supplement before reloading.
    Public Overrides Function EstableceDCPrincipal(Optional Background As Boolean = False, Optional FuerzaNuevo As Boolean = False, Optional Refrescar As Boolean = False) As EstadosAplicacion
        Dim Resultado As EstadosAplicacion = EstadosAplicacion.Nuevo
        If _idLog.HasValue Then
            Dim lg As logs = bd.logs.First(Function(x) x.idLog = _idLog.Value)
            ra = tsl5.Utilidades.deserializar(lg.LogXML, GetType(polizassg))
            ' The snapshot is not the stored policy: saving it would write its old policyholder data back.
            PermisosConcedidos.Nuevos = False
            PermisosConcedidos.Modificar = False
            Resultado = EstadosAplicacion.Modificando
        ElseIf Not FuerzaNuevo AndAlso _idPoliza.HasValue Then
            ra = bd.polizassg.First(Function(x) x.idPoliza = _idPoliza.Value)
            Resultado = EstadosAplicacion.Modificando
        ElseIf Not FuerzaNuevo AndAlso _idPolizaSuplemento.HasValue Then
            ' The supplement copies the base's fields (logs.Copia) and its people; the rest is its own.
            Dim base As polizassg = bd.polizassg.First(Function(x) x.idPoliza = _idPolizaSuplemento.Value)
            ra = logs.Copia(base)
            With ra
                .idPoliza = 0
                .NumeroSuplemento = base.NumeroSuplemento + 1
                .DescripcionSuplemento = Nothing
                .RechazoSuplemento = False
                .FechaBaja = Nothing
                .idCausaBaja = Nothing
                .FechaDocumentosSuplementoRevisado = Nothing
                .FechaEnvioCompania = Nothing
                .TieneSuplementoPosterior = False
                .FechaIncorporacionPropuesta = bdGestionSeltefen.Utilidades.AhoraMysql(bd)
            End With
            For Each ep In base.entidadespolizas
                ra.entidadespolizas.Add(New entidadespolizas With {.entidades = ep.entidades, .direcciones = ep.direcciones, .EsTomador = ep.EsTomador, .EsPagador = ep.EsPagador,
                    .EsConductorHabitual = ep.EsConductorHabitual, .EsConductorOcasional = ep.EsConductorOcasional, .EsPropietario = ep.EsPropietario,
                    .Telefono1 = ep.Telefono1, .Telefono2 = ep.Telefono2, .Email = ep.Email, .Observaciones = ep.Observaciones})
            Next
        Else
            ' Cleared so a later reload does not bring back the policy or supplement the screen was opened with.
            _idPoliza = Nothing
            _idPolizaSuplemento = Nothing
            ra = New polizassg With {.FechaIncorporacionPropuesta = bdGestionSeltefen.Utilidades.AhoraMysql(bd)}
        End If

        ' The policyholder's fields the screen edits, and AntesGuardar writes back to the entity and its link.
        If Not _idLog.HasValue Then
            ra.RellenaDatosTmpTomador(ra.Tomador)
            Dim t = ra.EntidadPolizaTomador
            If t IsNot Nothing Then
                ra.TomadorEsConductorHabitualTmp = t.EsConductorHabitual
                ra.TomadorEsConductorOcasionalTmp = t.EsConductorOcasional
                ra.TomadorEsPagadorTmp = t.EsPagador
                ra.TomadorEsPropietarioTmp = t.EsPropietario
            End If
            ra.RefrescaDatosTomadorTMP()
        End If

        Me.DataContext = ra
        ' Recibos, Documentos and Gestiones are bound to the policy in the XAML.
        gcAsegurados.ItemsSource = ra.entidadespolizas.Where(Function(x) Not x.EsTomador).ToList
        gcSiniestros.ItemsSource = bd.siniestros.Where(Function(x) x.idPoliza = ra.idPoliza).ToList
        gcSuplementos.ItemsSource = bd.vf_polizasextendidas.Where(Function(x) x.NumeroPoliza = ra.NumeroPoliza AndAlso x.idCompania = ra.idCompania).OrderBy(Function(x) x.NumeroSuplemento).AsNoTracking.ToList
        gcOtrasPolizassg.ItemsSource = bd.vf_polizasextendidas.Where(Function(x) x.CIFTomador = ra.CifTomadorTmp AndAlso x.idPoliza <> ra.idPoliza).OrderByDescending(Function(x) x.FechaEfecto).ToList
        gcLogs.ItemsSource = bd.logs.Where(Function(x) x.id = ra.idPoliza AndAlso x.Tabla = "POLIZASSG").ToList
        ' The agent's sub-agents still active, and the policy's own one even if it is not.
        cbSubAgente.ItemsSource = bd.subagentes.Where(Function(x) x.idAgente = ra.idAgente).ToList.Where(Function(x) Not x.FechaBaja.HasValue OrElse x.idSubagente = ra.idSubAgente.GetValueOrDefault).ToList
        ' The actions ucPolizaSG_EjecutarAccionAsync runs, offered once per container as ucRecibo does.
        If ContenedorAplicacion.cbAcciones.ItemsSource Is Nothing Then
            Dim Acciones As New List(Of tsWPF.Accion)
            Acciones.Add(New tsWPF.Accion With {.idAccion = 3, .Descripcion = "CREA SUPLEMENTO DE LA PÓLIZA"})
            Acciones.Add(New tsWPF.Accion With {.idAccion = 4, .Descripcion = "CAMBIOS DEL SUPLEMENTO RESPECTO AL ANTERIOR"})
            Acciones.Add(New tsWPF.Accion With {.idAccion = 5, .Descripcion = "NUEVO RECIBO DE LA PÓLIZA"})
            Acciones.Add(New tsWPF.Accion With {.idAccion = 6, .Descripcion = "NUEVO SINIESTRO DE LA PÓLIZA"})
            Acciones.Add(New tsWPF.Accion With {.idAccion = 7, .Descripcion = "GESTIÓN DOCUMENTAL: DOCUMENTOS A SOLICITAR"})
            Acciones.Add(New tsWPF.Accion With {.idAccion = 8, .Descripcion = "DESCARGAR PRESUPUESTO"})
            Acciones.Add(New tsWPF.Accion With {.idAccion = 9, .Descripcion = "DESCARGAR DOCUMENTOS DE LA PÓLIZA DESDE LA COMPAÑÍA"})
            ContenedorAplicacion.cbAcciones.ItemsSource = Acciones
            ContenedorAplicacion.beAcciones.EditValue = Acciones.First.idAccion
        End If
        Return Resultado
    End Function

End Class
