' Kinds of supporting document of an entry line (apuntes.TipoDocumento) that ucDiario checks. The values are the idTipo
' of apuntes.ListaTiposDocumentos, the list its combo shows.
Public Enum tipoDocumentoApunte
    Factura = 1
    Recibo = 3
End Enum
