' Leaves the partial ucEstadisticasDGS control unchanged and defines DatosEstRamoDGS, a plain
' holder of Double figures.
Partial Public Class ucEstadisticasDGS
    Inherits tsWPF.tsUserControl

    End Class
''' <summary>
''' Auto-implemented Doubles start at 0; nothing here computes or checks them.
''' </summary>
Public Class DatosEstRamoDGS
    ''' <summary>
    ''' Figures come as Total plus PF and PJ variants; no code keeps Total equal to their sum.
    ''' </summary>
    Public Property PrimasDevengadasTotal As Double
    Public Property PrimasDevengadasPF As Double
    Public Property PrimasDevengadasPJ As Double
    ''' <summary>
    ''' Percentages are stored as given, with no range or scale enforced.
    ''' </summary>
    Public Property PorcentajePrimasTotal As Double
    Public Property PorcentajePrimasPF As Double
    Public Property PorcentajePrimasPJ As Double

    Public Property ComisionesDevengadasTotal As Double
    Public Property ComisionesDevengadasPF As Double
    Public Property ComisionesDevengadasPJ As Double
    Public Property ComisionesAgenteTotal As Double
    Public Property ComisionesAgentePF As Double
    Public Property ComisionesAgentePJ As Double
    ''' <summary>
    ''' Fee figures have no PF or PJ variants.
    ''' </summary>
    Public Property HonorariosProfesionalesTotal As Double

    Public Property PrimasDevengadasNuevaProduccion As Double
    Public Property PrimasDevengadasNuevaProduccionPF As Double
    Public Property PrimasDevengadasNuevaProduccionPJ As Double

    Public Property PorcentajePrimasNuevaProduccion As Double
    Public Property PorcentajePrimasNuevaProduccionPF As Double
    Public Property PorcentajePrimasNuevaProduccionPJ As Double

    ''' <summary>
    ''' No agent-commission group exists for NuevaProduccion.
    ''' </summary>
    Public Property ComisionesDevengadasNuevaProduccion As Double
    Public Property ComisionesDevengadasNuevaProduccionPF As Double
    Public Property ComisionesDevengadasNuevaProduccionPJ As Double
    Public Property HonorariosProfesionalesNuevaProduccion As Double
End Class
