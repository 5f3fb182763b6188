Partial Public Class pagosliquidacionescias
    ' The amount to pay is the settlements' total plus the adjustment.
    Public Sub ActualizaImportePago()
        ' CDbl makes the sum a Double. For example, 1200.50 in settlements plus an adjustment of
        ' -20 gives 1180.50. ImportePago is only assigned here, so call this again after either
        ' operand changes.
        ImportePago = CDbl(ImporteLiquidaciones) + ImporteRegularizacion
    End Sub
End Class

Partial Public Class companias
    ' The insurer's id under the names the lists and dialogs read (production by agents, over-commissions, the DGS declaration).
    <NotMapped> Public ReadOnly Property id As Integer
        Get
            Return idCompania
        End Get
    End Property

    <NotMapped> Public ReadOnly Property idCia As Integer?
        Get
            Return idCompania
        End Get
    End Property

    ''' <summary>
    ''' A third alias for the same id. All three read idCompania and have no setter, so nothing can
    ''' be written through them.
    ''' </summary>
    <NotMapped> Public ReadOnly Property idCompañia As Integer
        Get
            Return idCompania
        End Get
    End Property
End Class

Partial Public Class enumeraciones
    ' Row of the per-insurer commissions summary (ProcesosYListados).
    Public Class ResumenComisionesCompania(Of T1, T2, T3, T4, T5, T6)
        ''' <summary>
        ''' Each column keeps whatever type its argument has. The constructor copies the arguments
        ''' in order, so callers must pass company, receipt count, receipts total, commission total,
        ''' agent commission and the last total in that order.
        ''' </summary>
        Public Sub New(Compañía As T1, Numero_Recibos As T2, Total_Recibos As T3, Total_Comision As T4, Comision_Agente As T5, Seltefen_Comision_Total As T6)
            Me.Compañía = Compañía
            Me.Numero_Recibos = Numero_Recibos
            Me.Total_Recibos = Total_Recibos
            Me.Total_Comision = Total_Comision
            Me.Comision_Agente = Comision_Agente
            Me.Seltefen_Comision_Total = Seltefen_Comision_Total
        End Sub
        Public Property Compañía As T1
        Public Property Numero_Recibos As T2
        Public Property Total_Recibos As T3
        Public Property Total_Comision As T4
        Public Property Comision_Agente As T5
        Public Property Seltefen_Comision_Total As T6
    End Class
End Class

Partial Public Class entidades
    ' A relation with another entity, seen from this one.
    Public Class EntidadRelacionada
        ''' <summary>
        ''' Records which end of an entidadesrelacionadas row the viewing entity sits on.
        ''' RelacionesEntreEntidades sets it for each row.
        ''' </summary>
        Public Enum TipoRelacionEntidadEnum
            EsPadreDeLaOtra = 0
            EsHijaDeLaOtra = 1
        End Enum
        Public Property TipoRelacion As TipoRelacionEntidadEnum
        Public Property EntRel As entidadesrelacionadas
        Public Property Entidad As entidades
        ''' <summary>
        ''' With no Entidad set, these two properties return Nothing instead of throwing.
        ''' </summary>
        Public ReadOnly Property RazonSocial As String
            Get
                Return Entidad?.RazonSocial
            End Get
        End Property
        Public ReadOnly Property CIF As String
            Get
                Return Entidad?.CIF
            End Get
        End Property
    End Class

    <NotMapped> Public ReadOnly Property RelacionesEntreEntidades As List(Of EntidadRelacionada)
        Get
            ' Rows from entidadesrelacionadas are tagged EsPadreDeLaOtra and point at entidades1.
            ' Rows from entidadesrelacionadas1 are tagged EsHijaDeLaOtra and point at entidades.
            ' Parents come first, then children. The list is rebuilt on every read, so changes
            ' made to a returned list are not kept.
            Dim l = entidadesrelacionadas.Select(Function(r) New EntidadRelacionada With {.TipoRelacion = EntidadRelacionada.TipoRelacionEntidadEnum.EsPadreDeLaOtra, .EntRel = r, .Entidad = r.entidades1}).ToList()
            l.AddRange(entidadesrelacionadas1.Select(Function(r) New EntidadRelacionada With {.TipoRelacion = EntidadRelacionada.TipoRelacionEntidadEnum.EsHijaDeLaOtra, .EntRel = r, .Entidad = r.entidades}))
            Return l
        End Get
    End Property

    ''' <summary>
    ''' Only an alias for the direcciones1 navigation property.
    ''' </summary>
    <NotMapped> Public ReadOnly Property DireccionPrincipal As direcciones
        Get
            Return direcciones1
        End Get
    End Property
End Class

Partial Public Class procesos
    ' The current user's rights on the process's permission (all granted when it has none).
    <NotMapped> Public ReadOnly Property Permiso As tsWPF.Permisos
        Get
            ' With no idPermiso there is no restriction: every right is granted and the database
            ' is not queried.
            If Not idPermiso.HasValue Then Return New tsWPF.Permisos With {.Consultar = True, .Nuevos = True, .Modificar = True, .Eliminar = True, .Impresion = True, .Otros = True}
            Using bd = gestionseltefenEntities.NuevoContexto()
                ' Otherwise rights are looked up by the permission id as text and the current
                ' user, with user 0 when Utilidades.dsc is not set.
                Return Utilidades.ObtienePermisos(bd, idPermiso.Value.ToString(), If(Utilidades.dsc Is Nothing, 0, Utilidades.dsc.idUsuario))
            End Using
        End Get
    End Property
End Class

Partial Public Class facturasrecibidas
    ' Recomputes the VAT quotas and totals from the three taxable bases and their rates, and the IRPF withholding
    ' (cents rounded half away from zero, as the screen does).
    Public Sub RefrescaExtensiones()
        ' A missing rate counts as 0. Each quota is rounded to cents on its own before the quotas
        ' are summed: 100.05 at 21% gives 21.0105, which rounds to 21.01. A midpoint such as 0.025
        ' rounds up to 0.03.
        CuotaIVA1 = Math.Round(BaseImponible1 * CDec(PorcentajeIVA1.GetValueOrDefault()) / 100D, 2, MidpointRounding.AwayFromZero)
        CuotaIVA2 = Math.Round(BaseImponible2 * CDec(PorcentajeIVA2.GetValueOrDefault()) / 100D, 2, MidpointRounding.AwayFromZero)
        CuotaIVA3 = Math.Round(BaseImponible3 * CDec(PorcentajeIVA3.GetValueOrDefault()) / 100D, 2, MidpointRounding.AwayFromZero)
        TotalBaseImponible = BaseImponible1 + BaseImponible2 + BaseImponible3
        TotalIVA = CuotaIVA1.Value + CuotaIVA2.Value + CuotaIVA3.Value
        ' IRPF is taken on the summed base and then subtracted. For example, a base of 1000 with
        ' 21% VAT and 15% IRPF gives 1000 + 210 − 150 = 1060.
        IRPF = Math.Round(TotalBaseImponible * PorcentajeIRPF / 100D, 2, MidpointRounding.AwayFromZero)
        TotalFactura = TotalBaseImponible + TotalIVA - IRPF
        ' ImportePagado is left untouched, so the pending amount follows the new total.
        ImportePendiente = TotalFactura - ImportePagado
    End Sub
End Class

Partial Public Class detallesfacturasrecibidas
    Public Sub RefrescaImporte()
        ' The line amount is rounded to cents first, and VAT is taken on the rounded amount. For
        ' example, 4 × 2.5 = 10.00, VAT at 21% is 2.10, and the total is 12.10.
        Importe = Math.Round(Cantidad * Precio, 2, MidpointRounding.AwayFromZero)
        ImporteIva = Math.Round(Importe * CDec(PorcentajeIVA) / 100D, 2, MidpointRounding.AwayFromZero)
        ImporteIvaIncluido = Importe + ImporteIva
    End Sub
End Class
