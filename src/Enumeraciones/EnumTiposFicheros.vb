Namespace Enumeraciones
''' <summary>
''' Members take implicit values 0 and 1 in declaration order, so reordering changes them.
''' </summary>
Friend Enum EnumTiposFicheros
    COMIDAS
    DIETAS_MENSUALES
End Enum
End Namespace
