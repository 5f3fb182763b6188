' Enumerations of the data layer. Values are stored as integers in their columns.
Public Enum TipoGestionEnum
    Comentario = 0
    Alta = 1
    Considerar = 2
    Imperativo = 3
    Impago = 4
    Devuelto = 5
    ENVIADA_CARTA = 6
    IMPRESO = 7
    IMPRESO_GENERICO = 8
    Impresion_de_Recibo = 9
    Envio_de_Documento_al_Asegurado = 10
    Solicitud_Datos_Asegurados = 11
End Enum

Public Enum tipocomision
    ComisionAgente = 0
    ComisionSeltefen = 1
    IncentivoAgente = 2
    IncentivoSeltefen = 3
End Enum

Public Enum TipoCajaEnum
    Efectivo = 0
    Banco = 1
    Tarjeta = 2
End Enum

Public Enum TipoMovimientoEnum
    Venta = 0
    Compra = 1
    Ingreso = 2
    Gasto = 3
    Traspaso = 4
    Cierre = 9
End Enum

Public Enum FormaComunicacionEnum
    Presencial = 0
    CARTA = 1
    Telefono = 2
    Email = 3
    SMS = 4
End Enum

Namespace Enums
    ' Kind of document an accounting entry is applied to (aplicacionesasientos.Tipo).
    Public Enum TipoAplicacionAsientoEnum
        Recibos = 1
        LiquidacionesCompanias = 2
        LiquidacionesAgentes = 3
        Remesas = 4
        FacturasRecibidas = 5
    End Enum
End Namespace

' Kind of adjustment of an agent's payments (regularizacionespagosagentes.Tipo).
Public Enum RegularizacionesAgentesTipos
    REGULARIZACION = 0
    DEVOLUCION_PAGO = 1
    RETORNO_COMISION = 2
End Enum
