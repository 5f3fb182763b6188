' Stand-in for AccesoWSZurichDocumentos.Codigos.CLaboralRegulado: the code list of the kinds of client identity
' document, used by ucPolizaSG to type the documents the API returns. The numbers stand in for the library's.
Namespace AccesoWSZurichDocumentos.Codigos
    Public Class CLaboralRegulado
        Public Enum TiposDocumentoCedulaCliente
            Del_CiudanoEspaniol = 1
            Del_CiudanoExtranjero = 2
            De_otrosPaises = 3
        End Enum
    End Class
End Namespace
