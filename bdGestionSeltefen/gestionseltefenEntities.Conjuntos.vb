' Entity sets of the tables. Entity-set name = property name = table name (the program compares EntitySet.Name as text).
Partial Public Class gestionseltefenEntities
    ''' <summary>
    ''' Each table below follows one pattern: a private ObjectSet field and a read-only property
    ''' whose getter hands Conjunto the set's name and that field. Adding a table means adding both
    ''' members and a name spelled exactly as the property, because the compiler cannot check the
    ''' string.
    ''' </summary>
    Private _accionessiniestros_eiac As ObjectSet(Of accionessiniestros_eiac)
    Public ReadOnly Property accionessiniestros_eiac As ObjectSet(Of accionessiniestros_eiac)
        Get
            ' The literal is the only link between this property and the model's entity set; the
            ' compiler accepts any spelling here.
            Return Conjunto("accionessiniestros_eiac", _accionessiniestros_eiac)
        End Get
    End Property
    Private _actualizacionessiniestros_eiac As ObjectSet(Of actualizacionessiniestros_eiac)
    Public ReadOnly Property actualizacionessiniestros_eiac As ObjectSet(Of actualizacionessiniestros_eiac)
        Get
            Return Conjunto("actualizacionessiniestros_eiac", _actualizacionessiniestros_eiac)
        End Get
    End Property
    Private _agentes As ObjectSet(Of agentes)
    ''' <summary>
    ''' ObtieneRecibosPendientesLiquidacionAgentes loads from this set, in one query, the agents
    ''' named by unsettled regularisations and copies their idAgente, Codigo and Nombre onto the
    ''' regularisation rows; an agent missing here leaves the row with the receipt's own agent
    ''' fields.
    ''' </summary>
    Public ReadOnly Property agentes As ObjectSet(Of agentes)
        Get
            Return Conjunto("agentes", _agentes)
        End Get
    End Property
    Private _agrupacionrecibossepa As ObjectSet(Of agrupacionrecibossepa)
    Public ReadOnly Property agrupacionrecibossepa As ObjectSet(Of agrupacionrecibossepa)
        Get
            Return Conjunto("agrupacionrecibossepa", _agrupacionrecibossepa)
        End Get
    End Property
    Private _amortizacionrecibos As ObjectSet(Of amortizacionrecibos)
    ''' <summary>
    ''' Obtiene_ve_amortizacionrecibos starts from this set, and
    ''' Obtiene_ve_detallesamortizacionrecibos joins it on idAmortizacion; an amortization reaches
    ''' its receipt only by idRecibo, matched against vf_recibosextendidos.
    ''' </summary>
    Public ReadOnly Property amortizacionrecibos As ObjectSet(Of amortizacionrecibos)
        Get
            Return Conjunto("amortizacionrecibos", _amortizacionrecibos)
        End Get
    End Property
    Private _aplicacionesasientos As ObjectSet(Of aplicacionesasientos)
    Public ReadOnly Property aplicacionesasientos As ObjectSet(Of aplicacionesasientos)
        Get
            Return Conjunto("aplicacionesasientos", _aplicacionesasientos)
        End Get
    End Property
    Private _apuntes As ObjectSet(Of apuntes)
    Public ReadOnly Property apuntes As ObjectSet(Of apuntes)
        Get
            Return Conjunto("apuntes", _apuntes)
        End Get
    End Property
    Private _apuntesmodelo As ObjectSet(Of apuntesmodelo)
    Public ReadOnly Property apuntesmodelo As ObjectSet(Of apuntesmodelo)
        Get
            Return Conjunto("apuntesmodelo", _apuntesmodelo)
        End Get
    End Property
    Private _asientos As ObjectSet(Of asientos)
    Public ReadOnly Property asientos As ObjectSet(Of asientos)
        Get
            Return Conjunto("asientos", _asientos)
        End Get
    End Property
    Private _asientosmodelos As ObjectSet(Of asientosmodelos)
    Public ReadOnly Property asientosmodelos As ObjectSet(Of asientosmodelos)
        Get
            Return Conjunto("asientosmodelos", _asientosmodelos)
        End Get
    End Property
    Private _avant2__suborganizaciones As ObjectSet(Of avant2__suborganizaciones)
    Public ReadOnly Property avant2__suborganizaciones As ObjectSet(Of avant2__suborganizaciones)
        Get
            Return Conjunto("avant2__suborganizaciones", _avant2__suborganizaciones)
        End Get
    End Property
    Private _bancos As ObjectSet(Of bancos)
    Public ReadOnly Property bancos As ObjectSet(Of bancos)
        Get
            Return Conjunto("bancos", _bancos)
        End Get
    End Property
    Private _cajas As ObjectSet(Of cajas)
    Public ReadOnly Property cajas As ObjectSet(Of cajas)
        Get
            Return Conjunto("cajas", _cajas)
        End Get
    End Property
    Private _certificados As ObjectSet(Of certificados)
    Public ReadOnly Property certificados As ObjectSet(Of certificados)
        Get
            Return Conjunto("certificados", _certificados)
        End Get
    End Property
    Private _codigospostales As ObjectSet(Of codigospostales)
    ''' <summary>
    ''' Rows pair a CodigoPostal with a CodigoMunicipio, and a postcode may have several;
    ''' ObtieneCodigoMunicipioMasCoincidente joins them to municipios, so a postcode with no row
    ''' here falls through to its whole province.
    ''' </summary>
    Public ReadOnly Property codigospostales As ObjectSet(Of codigospostales)
        Get
            Return Conjunto("codigospostales", _codigospostales)
        End Get
    End Property
    Private _colectivos As ObjectSet(Of colectivos)
    Public ReadOnly Property colectivos As ObjectSet(Of colectivos)
        Get
            Return Conjunto("colectivos", _colectivos)
        End Get
    End Property
    Private _comisionesagentes As ObjectSet(Of comisionesagentes)
    Public ReadOnly Property comisionesagentes As ObjectSet(Of comisionesagentes)
        Get
            Return Conjunto("comisionesagentes", _comisionesagentes)
        End Get
    End Property
    Private _comisionescompanias As ObjectSet(Of comisionescompanias)
    Public ReadOnly Property comisionescompanias As ObjectSet(Of comisionescompanias)
        Get
            Return Conjunto("comisionescompanias", _comisionescompanias)
        End Get
    End Property
    Private _companias As ObjectSet(Of companias)
    ''' <summary>
    ''' On every save, PasaCodigosTmp moves an insurer's _CodigoPostalTmp and _CodigoPoblacionTmp to
    ''' its direcciones row, creating that row when the insurer has none.
    ''' </summary>
    Public ReadOnly Property companias As ObjectSet(Of companias)
        Get
            Return Conjunto("companias", _companias)
        End Get
    End Property
    Private _conceptosapuntes As ObjectSet(Of conceptosapuntes)
    Public ReadOnly Property conceptosapuntes As ObjectSet(Of conceptosapuntes)
        Get
            Return Conjunto("conceptosapuntes", _conceptosapuntes)
        End Get
    End Property
    Private _conciliacionesbancarias As ObjectSet(Of conciliacionesbancarias)
    Public ReadOnly Property conciliacionesbancarias As ObjectSet(Of conciliacionesbancarias)
        Get
            Return Conjunto("conciliacionesbancarias", _conciliacionesbancarias)
        End Get
    End Property
    Private _correos As ObjectSet(Of correos)
    Public ReadOnly Property correos As ObjectSet(Of correos)
        Get
            Return Conjunto("correos", _correos)
        End Get
    End Property
    Private _cuentas As ObjectSet(Of cuentas)
    ''' <summary>
    ''' Obtiene_ve_detallesamortizacionrecibos picks from this set the accounts whose
    ''' idEmpresaAmortizacion equals the receipt's idCompania and whose ejercicioscontables period
    ''' covers the detail's month; AddTocuentas below adds through this property.
    ''' </summary>
    Public ReadOnly Property cuentas As ObjectSet(Of cuentas)
        Get
            Return Conjunto("cuentas", _cuentas)
        End Get
    End Property
    Private _cuentascorreo As ObjectSet(Of cuentascorreo)
    Public ReadOnly Property cuentascorreo As ObjectSet(Of cuentascorreo)
        Get
            Return Conjunto("cuentascorreo", _cuentascorreo)
        End Get
    End Property
    Private _departamentos As ObjectSet(Of departamentos)
    Public ReadOnly Property departamentos As ObjectSet(Of departamentos)
        Get
            Return Conjunto("departamentos", _departamentos)
        End Get
    End Property
    Private _detallesagrupacionrecibossepa As ObjectSet(Of detallesagrupacionrecibossepa)
    Public ReadOnly Property detallesagrupacionrecibossepa As ObjectSet(Of detallesagrupacionrecibossepa)
        Get
            Return Conjunto("detallesagrupacionrecibossepa", _detallesagrupacionrecibossepa)
        End Get
    End Property
    Private _detallesamortizacionrecibos As ObjectSet(Of detallesamortizacionrecibos)
    ''' <summary>
    ''' Details carry Mes as a yyyyMM integer. Obtiene_ve_amortizacionrecibos sums their
    ''' ValorAmortizado and takes ValorResidual from the detail with the highest Mes, while
    ''' Obtiene_ve_detallesamortizacionrecibos lists them one per row, filtered by month range.
    ''' </summary>
    Public ReadOnly Property detallesamortizacionrecibos As ObjectSet(Of detallesamortizacionrecibos)
        Get
            Return Conjunto("detallesamortizacionrecibos", _detallesamortizacionrecibos)
        End Get
    End Property
    Private _direcciones As ObjectSet(Of direcciones)
    ''' <summary>
    ''' Obtiene_ve_entidades reads the row here whose idDireccion is the entity's
    ''' idDireccionPrincipal. Rows saved with new codes get CodigoPostal, CodigoMunicipio and
    ''' CodigoProvincia from AsignaCodigos, and an empty town code is stored as Nothing.
    ''' </summary>
    Public ReadOnly Property direcciones As ObjectSet(Of direcciones)
        Get
            Return Conjunto("direcciones", _direcciones)
        End Get
    End Property
    Private _documentosasolicitar As ObjectSet(Of documentosasolicitar)
    Public ReadOnly Property documentosasolicitar As ObjectSet(Of documentosasolicitar)
        Get
            Return Conjunto("documentosasolicitar", _documentosasolicitar)
        End Get
    End Property
    Private _documentospolizassg As ObjectSet(Of documentospolizassg)
    Public ReadOnly Property documentospolizassg As ObjectSet(Of documentospolizassg)
        Get
            Return Conjunto("documentospolizassg", _documentospolizassg)
        End Get
    End Property
    Private _ejercicioscontables As ObjectSet(Of ejercicioscontables)
    ''' <summary>
    ''' This set is reached through cuentas.ejercicioscontables. Its FechaInicio and FechaFin are
    ''' turned into Year * 100 + Month so they can be compared with a detail's Mes, and the day of
    ''' the month plays no part.
    ''' </summary>
    Public ReadOnly Property ejercicioscontables As ObjectSet(Of ejercicioscontables)
        Get
            Return Conjunto("ejercicioscontables", _ejercicioscontables)
        End Get
    End Property
    Private _empresascontables As ObjectSet(Of empresascontables)
    Public ReadOnly Property empresascontables As ObjectSet(Of empresascontables)
        Get
            Return Conjunto("empresascontables", _empresascontables)
        End Get
    End Property
    Private _entidades As ObjectSet(Of entidades)
    ''' <summary>
    ''' On save, an added entity with no principal address gets its first address, or an empty one,
    ''' as direcciones1; that address is taken out of its address list and linked back once both
    ''' have ids. Obtiene_ve_entidades reads this set.
    ''' </summary>
    Public ReadOnly Property entidades As ObjectSet(Of entidades)
        Get
            Return Conjunto("entidades", _entidades)
        End Get
    End Property
    Private _entidadespolizas As ObjectSet(Of entidadespolizas)
    Public ReadOnly Property entidadespolizas As ObjectSet(Of entidadespolizas)
        Get
            Return Conjunto("entidadespolizas", _entidadespolizas)
        End Get
    End Property
    Private _entidadesrelacionadas As ObjectSet(Of entidadesrelacionadas)
    Public ReadOnly Property entidadesrelacionadas As ObjectSet(Of entidadesrelacionadas)
        Get
            Return Conjunto("entidadesrelacionadas", _entidadesrelacionadas)
        End Get
    End Property
    Private _enumeraciones As ObjectSet(Of enumeraciones)
    ''' <summary>
    ''' IdEnumeracion searches this set by Codigo and runs one query per call;
    ''' ObtieneRecibosPendientesDescobro resolves four codes this way before it filters receipts.
    ''' </summary>
    Public ReadOnly Property enumeraciones As ObjectSet(Of enumeraciones)
        Get
            Return Conjunto("enumeraciones", _enumeraciones)
        End Get
    End Property
    Private _estadossiniestros_eiac As ObjectSet(Of estadossiniestros_eiac)
    Public ReadOnly Property estadossiniestros_eiac As ObjectSet(Of estadossiniestros_eiac)
        Get
            Return Conjunto("estadossiniestros_eiac", _estadossiniestros_eiac)
        End Get
    End Property
    Private _expedientessiniestros_eiac As ObjectSet(Of expedientessiniestros_eiac)
    Public ReadOnly Property expedientessiniestros_eiac As ObjectSet(Of expedientessiniestros_eiac)
        Get
            Return Conjunto("expedientessiniestros_eiac", _expedientessiniestros_eiac)
        End Get
    End Property
    Private _extractosbancarios As ObjectSet(Of extractosbancarios)
    Public ReadOnly Property extractosbancarios As ObjectSet(Of extractosbancarios)
        Get
            Return Conjunto("extractosbancarios", _extractosbancarios)
        End Get
    End Property
    Private _facturasrecibidas As ObjectSet(Of facturasrecibidas)
    Public ReadOnly Property facturasrecibidas As ObjectSet(Of facturasrecibidas)
        Get
            Return Conjunto("facturasrecibidas", _facturasrecibidas)
        End Get
    End Property
    Private _ficheros As ObjectSet(Of ficheros)
    Public ReadOnly Property ficheros As ObjectSet(Of ficheros)
        Get
            Return Conjunto("ficheros", _ficheros)
        End Get
    End Property
    Private _ficheroscompanias As ObjectSet(Of ficheroscompanias)
    Public ReadOnly Property ficheroscompanias As ObjectSet(Of ficheroscompanias)
        Get
            Return Conjunto("ficheroscompanias", _ficheroscompanias)
        End Get
    End Property
    Private _ficherosconfiguracion As ObjectSet(Of ficherosconfiguracion)
    Public ReadOnly Property ficherosconfiguracion As ObjectSet(Of ficherosconfiguracion)
        Get
            Return Conjunto("ficherosconfiguracion", _ficherosconfiguracion)
        End Get
    End Property
    Private _gestionesrecibos As ObjectSet(Of gestionesrecibos)
    Public ReadOnly Property gestionesrecibos As ObjectSet(Of gestionesrecibos)
        Get
            Return Conjunto("gestionesrecibos", _gestionesrecibos)
        End Get
    End Property
    Private _gruposenumeraciones As ObjectSet(Of gruposenumeraciones)
    Public ReadOnly Property gruposenumeraciones As ObjectSet(Of gruposenumeraciones)
        Get
            Return Conjunto("gruposenumeraciones", _gruposenumeraciones)
        End Get
    End Property
    Private _gruposmenus As ObjectSet(Of gruposmenus)
    Public ReadOnly Property gruposmenus As ObjectSet(Of gruposmenus)
        Get
            Return Conjunto("gruposmenus", _gruposmenus)
        End Get
    End Property
    Private _gruposusuarios As ObjectSet(Of gruposusuarios)
    Public ReadOnly Property gruposusuarios As ObjectSet(Of gruposusuarios)
        Get
            Return Conjunto("gruposusuarios", _gruposusuarios)
        End Get
    End Property
    Private _historicocomisiones As ObjectSet(Of historicocomisiones)
    ''' <summary>
    ''' ObtieneComisionesPendientesLiquidacionAgentesAgrario returns rows of this set as entities,
    ''' not as a projection, ordered by idCodigoAgente and fechaIncorporacion.
    ''' </summary>
    Public ReadOnly Property historicocomisiones As ObjectSet(Of historicocomisiones)
        Get
            Return Conjunto("historicocomisiones", _historicocomisiones)
        End Get
    End Property
    Private _informescontables As ObjectSet(Of informescontables)
    Public ReadOnly Property informescontables As ObjectSet(Of informescontables)
        Get
            Return Conjunto("informescontables", _informescontables)
        End Get
    End Property
    Private _liquidacionesagenterecibos As ObjectSet(Of liquidacionesagenterecibos)
    Public ReadOnly Property liquidacionesagenterecibos As ObjectSet(Of liquidacionesagenterecibos)
        Get
            Return Conjunto("liquidacionesagenterecibos", _liquidacionesagenterecibos)
        End Get
    End Property
    Private _liquidacionesagentes As ObjectSet(Of liquidacionesagentes)
    Public ReadOnly Property liquidacionesagentes As ObjectSet(Of liquidacionesagentes)
        Get
            Return Conjunto("liquidacionesagentes", _liquidacionesagentes)
        End Get
    End Property
    Private _liquidacionescompanias As ObjectSet(Of liquidacionescompanias)
    ''' <summary>
    ''' This set is only reached here through liquidacionescompaniasrecibos.liquidacionescompanias.
    ''' In ObtieneRecibosPendientesDescobro, its idTipoLiquidacion decides whether a receipt counts
    ''' as settled, uncollected or returned.
    ''' </summary>
    Public ReadOnly Property liquidacionescompanias As ObjectSet(Of liquidacionescompanias)
        Get
            Return Conjunto("liquidacionescompanias", _liquidacionescompanias)
        End Get
    End Property
    Private _liquidacionescompaniasrecibos As ObjectSet(Of liquidacionescompaniasrecibos)
    ''' <summary>
    ''' These rows link receipts to settlements, and one receipt may appear in several settlements,
    ''' which is why the pending-uncollected filter uses Any and Not Any over them.
    ''' </summary>
    Public ReadOnly Property liquidacionescompaniasrecibos As ObjectSet(Of liquidacionescompaniasrecibos)
        Get
            Return Conjunto("liquidacionescompaniasrecibos", _liquidacionescompaniasrecibos)
        End Get
    End Property
    Private _liquidacionesviajes As ObjectSet(Of liquidacionesviajes)
    Public ReadOnly Property liquidacionesviajes As ObjectSet(Of liquidacionesviajes)
        Get
            Return Conjunto("liquidacionesviajes", _liquidacionesviajes)
        End Get
    End Property
    Private _logs As ObjectSet(Of logs)
    Public ReadOnly Property logs As ObjectSet(Of logs)
        Get
            Return Conjunto("logs", _logs)
        End Get
    End Property
    Private _mensajes As ObjectSet(Of mensajes)
    Public ReadOnly Property mensajes As ObjectSet(Of mensajes)
        Get
            Return Conjunto("mensajes", _mensajes)
        End Get
    End Property
    Private _menus As ObjectSet(Of menus)
    Public ReadOnly Property menus As ObjectSet(Of menus)
        Get
            Return Conjunto("menus", _menus)
        End Get
    End Property
    Private _movimientosbancarios As ObjectSet(Of movimientosbancarios)
    Public ReadOnly Property movimientosbancarios As ObjectSet(Of movimientosbancarios)
        Get
            Return Conjunto("movimientosbancarios", _movimientosbancarios)
        End Get
    End Property
    Private _movimientoscaja As ObjectSet(Of movimientoscaja)
    Public ReadOnly Property movimientoscaja As ObjectSet(Of movimientoscaja)
        Get
            Return Conjunto("movimientoscaja", _movimientoscaja)
        End Get
    End Property
    Private _municipios As ObjectSet(Of municipios)
    ''' <summary>
    ''' AsignaCodigos reads the province of the town code being saved from this set, getting Nothing
    ''' when the code is unknown. ObtieneCodigoMunicipioMasCoincidente loads whole lists of it into
    ''' memory for name matching, and Obtiene_ve_entidades takes Nombre and the province's name from
    ''' it.
    ''' </summary>
    Public ReadOnly Property municipios As ObjectSet(Of municipios)
        Get
            Return Conjunto("municipios", _municipios)
        End Get
    End Property
    Private _pagosliquidacionescias As ObjectSet(Of pagosliquidacionescias)
    Public ReadOnly Property pagosliquidacionescias As ObjectSet(Of pagosliquidacionescias)
        Get
            Return Conjunto("pagosliquidacionescias", _pagosliquidacionescias)
        End Get
    End Property
    Private _pagossiniestros_eiac As ObjectSet(Of pagossiniestros_eiac)
    Public ReadOnly Property pagossiniestros_eiac As ObjectSet(Of pagossiniestros_eiac)
        Get
            Return Conjunto("pagossiniestros_eiac", _pagossiniestros_eiac)
        End Get
    End Property
    Private _permisos As ObjectSet(Of permisos)
    Public ReadOnly Property permisos As ObjectSet(Of permisos)
        Get
            Return Conjunto("permisos", _permisos)
        End Get
    End Property
    Private _planeslineas As ObjectSet(Of planeslineas)
    Public ReadOnly Property planeslineas As ObjectSet(Of planeslineas)
        Get
            Return Conjunto("planeslineas", _planeslineas)
        End Get
    End Property
    Private _plantillas As ObjectSet(Of plantillas)
    Public ReadOnly Property plantillas As ObjectSet(Of plantillas)
        Get
            Return Conjunto("plantillas", _plantillas)
        End Get
    End Property
    Private _polizasagrario As ObjectSet(Of polizasagrario)
    Public ReadOnly Property polizasagrario As ObjectSet(Of polizasagrario)
        Get
            Return Conjunto("polizasagrario", _polizasagrario)
        End Get
    End Property
    Private _polizassg As ObjectSet(Of polizassg)
    ''' <summary>
    ''' Obtiene_ve_recibos reads the policy's AvisosEntidades through the receipt's polizassg
    ''' navigation for its ObservacionesPoliza column.
    ''' </summary>
    Public ReadOnly Property polizassg As ObjectSet(Of polizassg)
        Get
            Return Conjunto("polizassg", _polizassg)
        End Get
    End Property
    Private _procesos As ObjectSet(Of procesos)
    Public ReadOnly Property procesos As ObjectSet(Of procesos)
        Get
            Return Conjunto("procesos", _procesos)
        End Get
    End Property
    Private _provincias As ObjectSet(Of provincias)
    ''' <summary>
    ''' Obtiene_ve_entidades reaches this set from municipios.provincias for its Provincia column.
    ''' </summary>
    Public ReadOnly Property provincias As ObjectSet(Of provincias)
        Get
            Return Conjunto("provincias", _provincias)
        End Get
    End Property
    Private _ramos As ObjectSet(Of ramos)
    Public ReadOnly Property ramos As ObjectSet(Of ramos)
        Get
            Return Conjunto("ramos", _ramos)
        End Get
    End Property
    Private _ramosdgs As ObjectSet(Of ramosdgs)
    Public ReadOnly Property ramosdgs As ObjectSet(Of ramosdgs)
        Get
            Return Conjunto("ramosdgs", _ramosdgs)
        End Get
    End Property
    Private _ramosdgscompania As ObjectSet(Of ramosdgscompania)
    Public ReadOnly Property ramosdgscompania As ObjectSet(Of ramosdgscompania)
        Get
            Return Conjunto("ramosdgscompania", _ramosdgscompania)
        End Get
    End Property
    Private _recibos As ObjectSet(Of recibos)
    ''' <summary>
    ''' ObtieneRecibosPendientesDescobro filters this set and keeps only the ids, then reads the
    ''' matching vf_recibosextendidos rows. Obtiene_ve_recibos accepts any IQueryable of this type,
    ''' such as a filtered query on this set, and joins it with the view.
    ''' </summary>
    Public ReadOnly Property recibos As ObjectSet(Of recibos)
        Get
            Return Conjunto("recibos", _recibos)
        End Get
    End Property
    Private _registrosverifactu As ObjectSet(Of registrosverifactu)
    Public ReadOnly Property registrosverifactu As ObjectSet(Of registrosverifactu)
        Get
            Return Conjunto("registrosverifactu", _registrosverifactu)
        End Get
    End Property
    Private _regularizacionespagosagentes As ObjectSet(Of regularizacionespagosagentes)
    ''' <summary>
    ''' ObtieneRecibosPendientesLiquidacionAgentes turns every row whose idLiquidacionAgente is
    ''' still Nothing into an extra pending row with the amount negated.
    ''' </summary>
    Public ReadOnly Property regularizacionespagosagentes As ObjectSet(Of regularizacionespagosagentes)
        Get
            Return Conjunto("regularizacionespagosagentes", _regularizacionespagosagentes)
        End Get
    End Property
    Private _remesas As ObjectSet(Of remesas)
    Public ReadOnly Property remesas As ObjectSet(Of remesas)
        Get
            Return Conjunto("remesas", _remesas)
        End Get
    End Property
    Private _seriesfacturas As ObjectSet(Of seriesfacturas)
    Public ReadOnly Property seriesfacturas As ObjectSet(Of seriesfacturas)
        Get
            Return Conjunto("seriesfacturas", _seriesfacturas)
        End Get
    End Property
    Private _sesiones As ObjectSet(Of sesiones)
    Public ReadOnly Property sesiones As ObjectSet(Of sesiones)
        Get
            Return Conjunto("sesiones", _sesiones)
        End Get
    End Property
    Private _siniestros As ObjectSet(Of siniestros)
    Public ReadOnly Property siniestros As ObjectSet(Of siniestros)
        Get
            Return Conjunto("siniestros", _siniestros)
        End Get
    End Property
    Private _subagentes As ObjectSet(Of subagentes)
    Public ReadOnly Property subagentes As ObjectSet(Of subagentes)
        Get
            Return Conjunto("subagentes", _subagentes)
        End Get
    End Property
    Private _tiposgestionsiniestros As ObjectSet(Of tiposgestionsiniestros)
    Public ReadOnly Property tiposgestionsiniestros As ObjectSet(Of tiposgestionsiniestros)
        Get
            Return Conjunto("tiposgestionsiniestros", _tiposgestionsiniestros)
        End Get
    End Property
    Private _usuarios As ObjectSet(Of usuarios)
    Public ReadOnly Property usuarios As ObjectSet(Of usuarios)
        Get
            Return Conjunto("usuarios", _usuarios)
        End Get
    End Property
    Private _autorizacionesgrupos As ObjectSet(Of autorizacionesgrupos)
    Public ReadOnly Property autorizacionesgrupos As ObjectSet(Of autorizacionesgrupos)
        Get
            Return Conjunto("autorizacionesgrupos", _autorizacionesgrupos)
        End Get
    End Property
    Private _autorizacionesusuarios As ObjectSet(Of autorizacionesusuarios)
    Public ReadOnly Property autorizacionesusuarios As ObjectSet(Of autorizacionesusuarios)
        Get
            Return Conjunto("autorizacionesusuarios", _autorizacionesusuarios)
        End Get
    End Property
    ''' <summary>
    ''' The call goes through the property, so the set is first taken from Conjunto. The entity
    ''' stays in the Added state until SaveChanges, which raises SavingChanges (PasaCodigosTmp)
    ''' before inserting it.
    ''' </summary>
    Public Sub AddToficherosconfiguracion(entidad As ficherosconfiguracion)
        ficherosconfiguracion.AddObject(entidad)
    End Sub
    ''' <summary>
    ''' This follows the same path as AddToficherosconfiguracion; a new account becomes visible to
    ''' Obtiene_ve_detallesamortizacionrecibos only after it is saved, because that query reads the
    ''' database.
    ''' </summary>
    Public Sub AddTocuentas(entidad As cuentas)
        cuentas.AddObject(entidad)
    End Sub
    ''' <summary>
    ''' A postcode link added here is inserted on the next SaveChanges; until then
    ''' ObtieneCodigoMunicipioMasCoincidente, which queries the database, does not see it.
    ''' </summary>
    Public Sub AddTocodigospostales(entidad As codigospostales)
        codigospostales.AddObject(entidad)
    End Sub
End Class
