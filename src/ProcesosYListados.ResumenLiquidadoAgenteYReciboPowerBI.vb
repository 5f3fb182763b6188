' Two plain data classes are nested in the partial class ProcesosYListados, with no methods or
' shared state. One holds a monthly commission total per agent. The other holds one flat row per
' receipt, with policy, policyholder, date and commission figures.
Imports System.Data.Entity
Imports System.Data.SqlClient

Partial Public Class ProcesosYListados

  ''' <summary>
  ''' Holds one agent's commission total, keyed by CIF and a month number only, since it has no year
  ''' field.
  ''' </summary>
  Public Class ResumenLiquidadoAgente
    Public Property CIF As String
    Public Property Agente As String
    Public Property Mes As Integer
    ''' <summary>
    ''' A non-nullable Double, so an unset total reads as 0.
    ''' </summary>
    Public Property TotalComision As Double
  End Class

  ''' <summary>
  ''' One receipt per instance, with all fields kept flat.
  ''' </summary>
  Public Class ReciboPowerBI
    Public Property CodigoRecibo As String
    Public Property NumeroPoliza As String
    Public Property CIFTomador As String
    Public Property Tomador As String
    Public Property Matricula As String

    ''' <summary>
    ''' FechaEfecto is the only non-nullable date, so if it is never set it reads as
    ''' DateTime.MinValue.
    ''' </summary>
    Public Property FechaEfecto As DateTime
    Public Property FechaFacturacion As Nullable(Of DateTime)
    Public Property FechaPago As Nullable(Of DateTime)
    Public Property Compania As String
    Public Property Agente As String
    Public Property SubAgente As String
    Public Property Ramo As String
    Public Property Año As Integer
    Public Property Mes As Integer
    Public Property BienesAsegurados As String
    Public Property FechaBaja As Nullable(Of DateTime)
    Public Property CausaBaja As String
    Public Property TipoRecibo As String
    Public Property TipoPago As String
    ''' <summary>
    ''' Nullable amounts let a missing figure stay Nothing instead of reading as 0.
    ''' </summary>
    Public Property PrimaNeta As Nullable(Of Double)
    Public Property TotalRecibo As Nullable(Of Double)
    Public Property ComisionReciboPrimaNeta As Nullable(Of Double)
    Public Property PorcentajeReciboPrimaNeta As Nullable(Of Double)
    Public Property PorcentajeComisionAgente As Nullable(Of Double)
    Public Property ComisionAgente As Nullable(Of Double)
    Public Property ComisionSeltefenPrimaNeta As Nullable(Of Double)

    ''' <summary>
    ''' Plain Integer ids default to 0 when not assigned.
    ''' </summary>
    Public Property idRecibo As Integer
    Public Property idPoliza As Integer
    Public Property CIFTomador2 As String
    Public Property Telefono1Tomador As String
    Public Property Telefono2Tomador As String
    Public Property FechaRecepcionCia As Nullable(Of DateTime)
    Public Property FechaExpedicion As Nullable(Of DateTime)
    Public Property idSituacion As Nullable(Of Integer)
    Public Property FechaLiquidacionAgente As Nullable(Of DateTime)
    Public Property FechaLiquidacionCia As Nullable(Of DateTime)
    Public Property TelefonoMovilValido As String
    Public Property Observaciones As String
    Public Property ObservacionesPoliza As String
  End Class

End Class
