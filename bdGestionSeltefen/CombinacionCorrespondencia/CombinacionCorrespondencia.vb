Namespace CombinacionCorrespondencia
    ' Merge fields of the mail-merge templates (plantillas.Plantilla).
    Public Class Utilidades
        ' The merge (template + rows -> PDF) goes through the program's document engine, as the reports do (Informes.Generador):
        ' one document for all the rows, or with UnDocumentoPorFila one per row, joined in that order into one PDF.
        Public Shared Function FusionaPlantillaENPDF(plantilla As Byte(), datos As IEnumerable, UnDocumentoPorFila As Boolean) As Byte()
            ' The rows are materialized once so they can be counted and merged one at a time; the
            ' single-document path below still passes the original datos to the engine.
            Dim filas = datos.Cast(Of Object).ToList
            ' Without UnDocumentoPorFila, or with no rows at all, one engine call merges the whole
            ' set. An empty input therefore never reaches UnePdfs with zero streams, and the
            ' engine alone decides what an empty merge gives.
            If Not UnDocumentoPorFila OrElse filas.Count = 0 Then Return Informes.Genera(plantilla, datos).ToArray
            ' Each row is wrapped in a one-item list so the template sees a data source holding
            ' just that row; 3 rows yield 3 streams, in the rows' order.
            Dim documentos = filas.Select(Function(f) CType(Informes.Genera(plantilla, New List(Of Object) From {f}), IO.Stream)).ToArray
            ' GetTempFileName creates the file on disk, so the Finally below has a real file to
            ' delete even when UnePdfs fails.
            Dim fichero = IO.Path.GetTempFileName()
            Try
                ' Joins the per-row streams, in array order, into the temporary file, which is the
                ' only place the result exists before it is read back.
                TSpdfUtils.pdf.UnePdfs(documentos, fichero, True, True, Nothing, False)
                ' The bytes are read before the Finally runs, so deleting the file does not lose
                ' the result.
                Return IO.File.ReadAllBytes(fichero)
            Finally
                IO.File.Delete(fichero)
            End Try
        End Function

        ''' <summary>
        ''' Builds the merge rows for an agent invoice: one header row, or, with IncluyeRecibos, one
        ''' row per settled receipt, each carrying the whole header.
        ''' </summary>
        Public Shared Function ObtieneCCFacturaAG(factura As liquidacionesagentes, IncluyeRecibos As Boolean) As List(Of CombinacionCorrespondenciaFacturaAG)
            ' The invoice may have no agent; every ag?. below then gives Nothing instead of
            ' throwing.
            Dim ag = factura.agentes
            ' Values stored on the invoice (RazonSocial, CIF) win over the agent's current ones,
            ' and FechaFactura falls back to Fecha when it is Nothing.
            Dim cab As New CombinacionCorrespondenciaFacturaAG With {
                .NumeroFactura = factura.ObtieneNumeroFactura, .FechaFactura = If(factura.FechaFactura, factura.Fecha), .ReferenciaHP = factura.ReferenciaHP,
                .RazonSocial = If(factura.RazonSocial, ag?.Nombre), .CIF = If(factura.CIF, ag?.CIF), .CodigoAgente = ag?.Codigo, .Direccion = ag?.Direccion,
                .IBAN = ag?.IBAN, .BrutoComisiones = factura.BrutoComisiones, .BaseImponible = factura.BaseImponible, .PorcentajeIVA = factura.PorcentajeIVA,
                .IVA = factura.IVA, .PorcentajeIRPF = factura.PorcentajeIRPF, .IRPF = factura.IRPF, .Importe = factura.Importe, .EnlaceQR = factura.EnlaceQR}
            ' When receipts are not asked for, or the invoice has none, the header alone is
            ' returned, so the template still gets one record.
            If Not IncluyeRecibos OrElse factura.liquidacionesagenterecibos.Count = 0 Then Return New List(Of CombinacionCorrespondenciaFacturaAG) From {cab}
            Return factura.liquidacionesagenterecibos.Select(Function(l)
                                                                 ' Each receipt row starts as a copy of the header.
                                                                 ' Its properties are strings and value types, so no
                                                                 ' row can change another through the copy.
                                                                 Dim c = CType(cab.MemberwiseCopy(), CombinacionCorrespondenciaFacturaAG)
                                                                 ' A link row whose receipt or policy is missing
                                                                 ' gives Nothing for these fields instead of failing.
                                                                 c.CodigoRecibo = l.recibos?.CodigoRecibo
                                                                 c.NumeroPoliza = l.recibos?.polizassg?.NumeroPoliza
                                                                 c.FechaEfectoRecibo = l.recibos?.FechaEfecto
                                                                 ' ImporteRecibo is the amount on the link row, not a
                                                                 ' total read from the receipt itself.
                                                                 c.ImporteRecibo = l.Importe
                                                                 Return c
                                                             End Function).ToList()
        End Function

        ''' <summary>
        ''' One row per receipt, in list order. The receipt's own effect and due dates are kept
        ''' because ConPoliza does not touch them, and the agent fields stay Nothing unless
        ''' IncluyeAgente.
        ''' </summary>
        Public Shared Function ObtieneCCRecibos(recibos As List(Of recibos), IncluyeAgente As Boolean) As List(Of CombinacionCorrespondenciaRecibos)
            Return recibos.Select(Function(r) ConPoliza(New CombinacionCorrespondenciaRecibos With {
                                          .CodigoRecibo = r.CodigoRecibo, .NumeroRecibo = r.NumeroRecibo, .FechaEfecto = r.FechaEfecto, .FechaVencimiento = r.FechaVencimiento,
                                          .PrimaNeta = r.PrimaNeta, .TotalRecibo = r.TotalRecibo, .IBAN = r.IBAN,
                                          .Agente = If(IncluyeAgente, r.agentes?.Nombre, Nothing), .TelefonoAgente = If(IncluyeAgente, r.agentes?.Telefono1, Nothing)}, r.polizassg)).ToList()
        End Function

        ' The policy's fields and its policyholder's, with the principal address, as every letter about a policy has them.
        Private Shared Function ConPoliza(Of T As CombinacionCorrespondenciaBase)(c As T, p As polizassg) As T
            ' A receipt or claim without a policy passes Nothing here, and every field set below
            ' then becomes Nothing.
            Dim tom = p?.Tomador
            Dim d = tom?.direcciones1
            ' ConPoliza runs after the caller's initializer, so it would overwrite any of these
            ' fields set there; the callers leave them to it.
            c.NumeroPoliza = p?.NumeroPoliza : c.Compania = p?.companias?.Nombre : c.Ramo = p?.ramos?.Descripcion
            c.BienesAsegurados = p?.BienesAsegurados : c.Matricula = p?.Matricula
            c.Tomador = tom?.RazonSocial : c.CIF = tom?.CIF : c.Telefono = tom?.Telefono1 : c.Email = tom?.Email
            ' Town and province come from the municipality chain of the policyholder's
            ' direcciones1 address.
            c.Direccion = d?.Direccion : c.CodigoPostal = d?.CodigoPostal : c.Poblacion = d?.municipios?.Nombre : c.Provincia = d?.municipios?.provincias?.Nombre
            Return c
        End Function

        ''' <summary>
        ''' One row per claim. Unlike receipt rows, FechaEfecto and FechaVencimiento here are the
        ''' policy's, and the opposing party and the workshop come from the claim's two entity
        ''' links.
        ''' </summary>
        Public Shared Function ObtieneCCSiniestros(siniestros As List(Of siniestros)) As List(Of CombinacionCorrespondenciaSiniestros)
            Return siniestros.Select(Function(s) ConPoliza(New CombinacionCorrespondenciaSiniestros With {
                                             .idSiniestro = s.idSiniestro, .ReferenciaCompania = s.ReferenciaCompania, .FechaAccidente = s.FechaAccidente,
                                             .DescripcionSiniestro = s.DescripcionSiniestro, .DanosCliente = s.DanosCliente, .DanosContrario = s.DanosContrario,
                                             .FechaEfecto = s.polizassg?.FechaEfecto, .FechaVencimiento = s.polizassg?.FechaVencimiento,
                                             .Contrario = s.entidades?.RazonSocial, .CiaContrario = s.CiaContrario, .Taller = s.entidades1?.RazonSocial}, s.polizassg)).ToList()
        End Function
    End Class

    ' Fields shared by every template about a policy and its policyholder.
    Public Class CombinacionCorrespondenciaBase
        Public Property Tomador As String
        ''' <summary>
        ''' In policy rows this is the policyholder's CIF; in invoice rows it is the invoice's or
        ''' the agent's CIF.
        ''' </summary>
        Public Property CIF As String
        ''' <summary>
        ''' The policyholder's address line in policy rows; invoice rows put the agent's Direccion
        ''' here.
        ''' </summary>
        Public Property Direccion As String
        Public Property CodigoPostal As String
        Public Property Poblacion As String
        Public Property Provincia As String
        Public Property Telefono As String
        Public Property Email As String
        Public Property NumeroPoliza As String
        Public Property Compania As String
        Public Property Ramo As String
        Public Property Matricula As String
        Public Property BienesAsegurados As String
        ''' <summary>
        ''' These hold the receipt's own dates in receipt rows and the policy's in claim rows.
        ''' Invoice rows leave them empty and use FechaEfectoRecibo instead.
        ''' </summary>
        Public Property FechaEfecto As Date?
        Public Property FechaVencimiento As Date?
        ''' <summary>
        ''' Set when the row is constructed, so a merge prints the day the rows were built; copies
        ''' made by MemberwiseCopy keep the header's value.
        ''' </summary>
        Public Property Fecha As Date = Today
        ''' <summary>
        ''' MemberwiseClone is Protected, so this Friend wrapper is what lets Utilidades copy a row
        ''' from outside the class.
        ''' </summary>
        Friend Function MemberwiseCopy() As Object
            Return MemberwiseClone()
        End Function
    End Class

    Public Class CombinacionCorrespondenciaRecibos
        Inherits CombinacionCorrespondenciaBase
        Public Property CodigoRecibo As String
        Public Property NumeroRecibo As String
        Public Property PrimaNeta As Double?
        Public Property TotalRecibo As Double?
        Public Property IBAN As String
        ''' <summary>
        ''' Agente and TelefonoAgente are filled only when ObtieneCCRecibos is called with
        ''' IncluyeAgente.
        ''' </summary>
        Public Property Agente As String
        Public Property TelefonoAgente As String
    End Class

    Public Class CombinacionCorrespondenciaSiniestros
        Inherits CombinacionCorrespondenciaBase
        ''' <summary>
        ''' idSiniestro is not nullable, so a claim row always carries its key.
        ''' </summary>
        Public Property idSiniestro As Integer
        Public Property ReferenciaCompania As String
        Public Property FechaAccidente As Date?
        Public Property DescripcionSiniestro As String
        Public Property DanosCliente As String
        Public Property DanosContrario As String
        ''' <summary>
        ''' Contrario is the RazonSocial of the claim's entidades link, while CiaContrario is copied
        ''' as text from the claim.
        ''' </summary>
        Public Property Contrario As String
        Public Property CiaContrario As String
        Public Property Taller As String
    End Class

    Public Class CombinacionCorrespondenciaFacturaAG
        Inherits CombinacionCorrespondenciaBase
        Public Property NumeroFactura As String
        ''' <summary>
        ''' Taken from the invoice's FechaFactura or, when that is Nothing, from its Fecha.
        ''' </summary>
        Public Property FechaFactura As Date
        Public Property ReferenciaHP As String
        Public Property RazonSocial As String
        Public Property CodigoAgente As String
        Public Property IBAN As String
        ''' <summary>
        ''' The invoice amounts are copied as stored; nothing here recomputes them.
        ''' </summary>
        Public Property BrutoComisiones As Double
        Public Property BaseImponible As Double
        Public Property PorcentajeIVA As Double
        Public Property IVA As Double
        Public Property PorcentajeIRPF As Double
        Public Property IRPF As Double
        Public Property Importe As Double
        Public Property EnlaceQR As String
        ''' <summary>
        ''' These three receipt fields are filled only on per-receipt rows and stay Nothing on the
        ''' header-only row.
        ''' </summary>
        Public Property CodigoRecibo As String
        Public Property FechaEfectoRecibo As Date?
        ''' <summary>
        ''' Decimal?, while the invoice amounts above are Double.
        ''' </summary>
        Public Property ImporteRecibo As Decimal?
    End Class

    ' Product templates (quotes, certificates, applications): the common policy fields are their merge fields.
    Public Class CombinacionCorrespondenciaAccidentesIndividualesAXA
        Inherits CombinacionCorrespondenciaBase
    End Class
    ''' <summary>
    ''' A product template with no fields of its own. It merges only the base fields, and the class
    ''' gives the template its own type.
    ''' </summary>
    Public Class CombinacionCorrespondenciaCasetasRiegoAXA
        Inherits CombinacionCorrespondenciaBase
    End Class
    Public Class CombinacionCorrespondenciaCertificadoTractores
        Inherits CombinacionCorrespondenciaBase
    End Class
    Public Class CombinacionCorrespondenciaPatinetes
        Inherits CombinacionCorrespondenciaBase
    End Class
    Public Class CombinacionCorrespondenciaPolizasG
        Inherits CombinacionCorrespondenciaBase
    End Class
    Public Class CombinacionCorrespondenciaPresupuestoTractores
        Inherits CombinacionCorrespondenciaBase
    End Class
    Public Class CombinacionCorrespondenciaRCCaballos
        Inherits CombinacionCorrespondenciaBase
    End Class
    Public Class CombinacionCorrespondenciaRCCotosCazaCaser
        Inherits CombinacionCorrespondenciaBase
    End Class
    Public Class CombinacionCorrespondenciaRCMaquinariaAgricola
        Inherits CombinacionCorrespondenciaBase
    End Class
    Public Class CombinacionCorrespondenciaRCPerros
        Inherits CombinacionCorrespondenciaBase
    End Class
    Public Class CombinacionCorrespondenciaRCSociosCaser
        Inherits CombinacionCorrespondenciaBase
    End Class
    Public Class CombinacionCorrespondenciaRCSociosZurich
        Inherits CombinacionCorrespondenciaBase
    End Class
    Public Class CombinacionCorrespondenciaSaludMapfre
        Inherits CombinacionCorrespondenciaBase
    End Class
    Public Class CombinacionCorrespondenciaTarificadorMaquinaria
        Inherits CombinacionCorrespondenciaBase
    End Class
    Public Class CombinacionCorrespondenciaTractoresEuropAssistance
        Inherits CombinacionCorrespondenciaBase
    End Class
    ''' <summary>
    ''' Like the other product classes, it merges the base fields only, with Fecha defaulting to the
    ''' day the row is built.
    ''' </summary>
    Public Class CombinacionCorrespondenciaTransportesAXA
        Inherits CombinacionCorrespondenciaBase
    End Class
End Namespace
