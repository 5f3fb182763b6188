' One receipt of the XML export of ucRecibos (action 4); the same data as the TXT export.
Public Class DatosRecibosExportacion
    Public Property NumeroPoliza As String
    Public Property CodigoRecibo As String
    Public Property FechaEfecto As Date
    Public Property FechaVencimiento As Date
    ''' <summary>
    ''' Nullable, so a receipt with no figure for a field keeps Nothing here rather than zero.
    ''' </summary>
    Public Property PrimaNeta As Double?
    Public Property BonificacionORecargo As Decimal?
    Public Property Consorcio As Decimal?
    Public Property Impuesto As Decimal?
    Public Property TotalRecibo As Double?
    Public Property TotalComision As Double?
    Public Property ComisionAgente As Double?

    ' Needed by the XML serializer.
    Public Sub New()
    End Sub

    ''' <summary>
    ''' Copies the receipt row field by field under the same names, so one element of the XML export
    ''' holds the same values as that row.
    ''' </summary>
    Public Sub New(r As bdGestionSeltefen.ve_recibos)
        NumeroPoliza = r.NumeroPoliza
        CodigoRecibo = r.CodigoRecibo
        FechaEfecto = r.FechaEfecto
        FechaVencimiento = r.FechaVencimiento
        PrimaNeta = r.PrimaNeta
        BonificacionORecargo = r.BonificacionORecargo
        Consorcio = r.Consorcio
        Impuesto = r.Impuesto
        TotalRecibo = r.TotalRecibo
        TotalComision = r.TotalComision
        ComisionAgente = r.ComisionAgente
    End Sub
End Class
