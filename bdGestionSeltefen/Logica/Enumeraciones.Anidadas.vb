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
    ' asientos.Tipo of the automatic postings: each is an ordinary entry, the type the official renumbering numbers.
    Public Enum TS_SG_ASIENTOS_TIPO
        facturacion = tiposasientos.Normal
        liquidacionCompania = tiposasientos.Normal
        liquidacionAgente = tiposasientos.Normal
        remesa = tiposasientos.Normal
        devueltosBanco = tiposasientos.Normal
        devueltosCia = tiposasientos.Normal
    End Enum
End Class
