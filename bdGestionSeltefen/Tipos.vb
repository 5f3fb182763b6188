' Records the program fills, shows in grids or exports to Excel (every public property becomes a column).
Public Class ListadoAsegurados
    ''' <summary>
    ''' Rows come from vf_recibosextendidos.AListadoAsegurados, one per receipt, so a policyholder
    ''' with several receipts appears several times, each with its own CodigoRecibo and FechaEfecto.
    ''' </summary>
    Public Property Tomador As String
    Public Property CIF As String
    Public Property Telefono1 As String
    Public Property Telefono2 As String
    Public Property Email As String
    Public Property NumeroPoliza As String
    Public Property Compania As String
    Public Property Ramo As String
    Public Property BienesAsegurados As String
    Public Property Matricula As String
    Public Property Agente As String
    Public Property SubAgente As String
    Public Property CodigoRecibo As String
    Public Property FechaEfecto As Date
End Class

''' <summary>
''' Cancellation listing: FechaBaja and TotalRecibo are nullable, so a receipt with no cancellation
''' date or no total keeps Nothing instead of a default date or zero.
''' </summary>
Public Class ListadoBajas
    Public Property CodigoRecibo As String
    Public Property NumeroPoliza As String
    Public Property Compania As String
    Public Property Ramo As String
    Public Property Tomador As String
    Public Property CIFTomador As String
    Public Property Telefono1 As String
    Public Property Telefono2 As String
    Public Property Email As String
    Public Property Matricula As String
    Public Property Agente As String
    Public Property FechaEfecto As Date
    Public Property FechaVencimiento As Date
    Public Property FechaBaja As Date?
    Public Property CausaBaja As String
    Public Property TotalRecibo As Double?
End Class

''' <summary>
''' Policy listing with the policy columns of ListadoBajas but without the receipt code, cause and
''' total, and with BienesAsegurados added.
''' </summary>
Public Class ListadoGenerico
    Public Property NumeroPoliza As String
    Public Property Compania As String
    Public Property Ramo As String
    Public Property Tomador As String
    Public Property CIFTomador As String
    Public Property Telefono1 As String
    Public Property Telefono2 As String
    Public Property Email As String
    Public Property BienesAsegurados As String
    Public Property Matricula As String
    Public Property Agente As String
    Public Property FechaEfecto As Date
    Public Property FechaVencimiento As Date
    Public Property FechaBaja As Date?
End Class

''' <summary>
''' Reduced policy listing with one row per policy supplement, carrying the cancellation date and
''' cause.
''' </summary>
Public Class ListadoReducido
    Public Property NumeroPoliza As String
    Public Property NumeroSuplemento As Integer
    Public Property Compania As String
    Public Property Ramo As String
    Public Property Tomador As String
    Public Property CIFTomador As String
    Public Property Matricula As String
    Public Property Agente As String
    Public Property SubAgente As String
    Public Property FechaEfecto As Date
    Public Property FechaBaja As Date?
    Public Property CausaBaja As String
End Class

''' <summary>
''' Per-insurer summary that nests policies, and through them receipts and claims; NumDePolizas and
''' the four totals are plain stored values, not derived from PolizasEntidad here, so whoever fills
''' the object must keep them consistent.
''' </summary>
Public Class CartillaSeguroGenerales
    Public Property Cia As String
    Public Property Cif As String
    Public Property Rso As String
    Public Property NumDePolizas As Integer
    ''' <summary>
    ''' The list has no initializer, so it is Nothing until the code that fills the object assigns
    ''' one.
    ''' </summary>
    Public Property PolizasEntidad As List(Of PolizaGeneral)
    Public Property TotalCia As Double
    Public Property TotalPagados As Double
    Public Property TotalPendiente As Double
    Public Property TotalAnulados As Double
End Class

Public Class PolizaGeneral
    Public Property Compañia As String
    Public Property NumeroPoliza As String
    Public Property Ramo As String
    ''' <summary>
    ''' Both lists start as Nothing; a policy with no receipts or claims needs them set to empty
    ''' lists before they are enumerated.
    ''' </summary>
    Public Property RecibosPolizas As List(Of ReciboPoliza)
    Public Property SiniestrosEntidad As List(Of SiniestroGeneral)
End Class

Public Class ReciboPoliza
    Public Property BienesAsegurados As String
    Public Property CausaBaja As String
    Public Property Duracion As String
    ''' <summary>
    ''' FechaBaja is text here while FechaEfecto and FechaVencimiento are Date, so comparisons or
    ''' sorts on it are textual; FechaPago is nullable and stays Nothing when no payment date is
    ''' set.
    ''' </summary>
    Public Property FechaBaja As String
    Public Property FechaEfecto As Date
    Public Property FechaPago As Date?
    Public Property FechaVencimiento As Date
    Public Property Importe As Double
    Public Property Matricula As String
    Public Property TipoPago As String
End Class

Public Class SiniestroGeneral
    Public Property IdSiniestro As Integer
    ''' <summary>
    ''' FechaSiniestro is held as text, not Date, so it carries whatever format its filler writes.
    ''' </summary>
    Public Property FechaSiniestro As String
    Public Property Culpabilidad As String
    Public Property DescripcionSiniestro As String
    Public Property DanoCliente As String
    Public Property DanoContrario As String
    Public Property RefCompania As String
End Class

' A receipt read from an insurer's file, checked before it is incorporated.
Public Class ReciboAIncorporar
    ''' <summary>
    ''' Correcto, Corregible, Actualizado, PagadoEnCia and Mensaje hold the result of the check;
    ''' nothing in this class sets them, and they start as False and Nothing.
    ''' </summary>
    Public Property Correcto As Boolean
    Public Property Corregible As Boolean
    Public Property Actualizado As Boolean
    Public Property PagadoEnCia As Boolean
    Public Property Mensaje As String
    Public Property Código_Recibo As String
    Public Property Número_Póliza As String
    Public Property Código_Cia As String
    Public Property Tipo As String
    Public Property Tomador As String
    Public Property Matrícula As String
    Public Property Ramo As String
    Public Property Agente As String
    Public Property Subagente As String
    Public Property Bienes_Asegurados As String
    Public Property IBAN As String
    Public Property Fecha_Efecto As Date
    Public Property Fecha_Vencimiento As Date
    Public Property Fecha_Fichero As Date
    Public Property Total_Recibo As Double
    ''' <summary>
    ''' Poliza and Recibo are entity rows linked to this file receipt; they are Nothing until the
    ''' checking code assigns them.
    ''' </summary>
    Public Property Poliza As polizassg
    Public Property Recibo As recibos
End Class

' A policy read from an insurer's EIAC file.
Public Class PolizaEIAC_Seltefen
    ''' <summary>
    ''' As in ReciboAIncorporar, these flags and Mensaje record the outcome of the check and start
    ''' as False and Nothing.
    ''' </summary>
    Public Property Correcto As Boolean
    Public Property Corregible As Boolean
    Public Property Mensaje As String
    Public Property idCompania As Integer
    Public Property NombreCompania As String
    Public Property NombreFichero As String
    Public Property NumeroPoliza As String
    ''' <summary>
    ''' NumeroSuplemento is text here, unlike the Integer NumeroSuplemento of vf_polizasextendidas,
    ''' so it must be converted before it is compared with stored policies.
    ''' </summary>
    Public Property NumeroSuplemento As String
    ' The branch: that of the insurer's code CodigoRamo (ramosdgscompania), else the ramos of that code; the grid's combo
    ' of ramos sets it.
    Public Property CodigoRamo As String
    Public Property Ramo As ramos
    Public Property Agente As String
    Public Property FaseP As String
    Public Property FormaPago As String
    ''' <summary>
    ''' Every date of this class is nullable, so a policy can lack any of them, and code reading
    ''' them must check HasValue.
    ''' </summary>
    Public Property FechaEfecto As Date?
    Public Property FechaBaja As Date?
    Public Property FechavtoProx As Date?
    Public Property Impagado As String
    Public Property NumeroRecibos As String
    ''' <summary>
    ''' Premiums are Decimal? here, while the receipt views use Double for amounts, so mixing them
    ''' needs an explicit conversion.
    ''' </summary>
    Public Property PrimaNetaAnual As Decimal?
    Public Property PrimaTotalAnual As Decimal?
    Public Property PrimaNCConsorcio As Decimal?
    Public Property PrimaNCFNF As Decimal?
    Public Property PrimaNCGastosFra As Decimal?
    Public Property PrimaNCCesionAcomp As Decimal?
    Public Property TomadorNif As String
    Public Property TomadorNombre As String
    Public Property TomadorApellidos As String
    Public Property DomicilioRisgo As String
    Public Property matriculaAMPLIADA As String
    Public Property MatriculaAnterior As String
    Public Property MatriculaVehiculoRemolcado As String
    Public Property MarcaVehiculo As String
    Public Property ModeloVehiculo As String
    Public Property TipoVehiculo As String
    Public Property TipoRemolque As String
    Public Property UtilizacionVehiculo As String
    Public Property Cilindrada As String
    Public Property CVFiscales As String
    Public Property PotenciaTara As String
    Public Property FechaMatriculacion As Date?
    Public Property FechaVencimientoITV As Date?
    ''' <summary>
    ''' The entity policy linked to this file row, which is Nothing until it is assigned.
    ''' </summary>
    Public Property Poliza As polizassg
End Class
