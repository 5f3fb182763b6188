' Enumerations nested in entity classes.
Partial Public Class registrosverifactu
    Public Enum AplicacionEnum
        LiquidacionAgentes = 1
        FacturacionRecibos = 2
    End Enum
End Class

Partial Public Class companias
    Public Enum FormaLiquidacionEnum
        Transferencia = 0
        Compensacion = 1
    End Enum
End Class

Partial Public Class seriesfacturas
    Public Enum ClaseFacturaEnum
        Ordinaria = 0
        Rectificativa = 1
        Simplificada = 2
    End Enum
End Class

Partial Public Class recibos
    Public Enum TipoGeneracionEnum
        Correo_Solicitud_Datos_Asegurados = 1
    End Enum
End Class

Partial Public Class enumeraciones
    Public Enum TS_SG_ASIENTOS_TIPO
        facturacion = 1
        liquidacionCompania = 2
        liquidacionAgente = 3
        remesa = 4
        devueltosBanco = 5
        devueltosCia = 6
    End Enum
End Class
