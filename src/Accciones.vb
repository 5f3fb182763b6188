' Action ids of ucRecibo. The values are the idAccion of the action list built in ucRecibo.ContextoTituloYTeclas.
Public Enum Accciones
    ImprimirPlantillaRecibo = 1
    ImprimirDocumentoOrigenRecibo = 2
    SustituirRecibo = 3
    DevolucionPago = 4
    ImprimirRecibo = 5
    ApunteCobradoEnCiaYaFact = 6
    ImprimirReciboConCorrectoraE = 7
End Enum
