''' <summary>
''' Holds a flat record of public fields with no behavior: five integer codes and eight double
''' amounts, several paired as PF and PJ, every field starting at zero until callers assign it.
''' </summary>
Public Class DatosRamoNoVida
    Public CodigoDistriRamo As Integer = 0
    Public CodigoGrupoRamo As Integer = 0
    Public CodigoRamo As Integer = 0
    Public CodigoTramo As Integer = 0
    Public NumListTramo As Integer = 0

    Public PrimasDevengadasPF As Double = 0
    Public PrimasDevengadasPJ As Double = 0
    Public PorcentajeDevengadasPF As Double = 0
    Public PorcentajeDevengadasPJ As Double = 0
    Public PrimasInversion As Double = 0
    Public Comisiones As Double = 0
    Public HonorariosPF As Double = 0
    Public HonorariosPJ As Double = 0
End Class
