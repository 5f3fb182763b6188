Partial Public Class apuntes
    ' Kinds of supporting document of an entry line (apuntes.TipoDocumento), for the combo boxes.
    Public Class TipoDocumentoApunte
        ''' <summary>
        ''' Same numbers as apuntes.TipoDocumento; asientos.Apunta writes 3, which is Recibo.
        ''' </summary>
        Public Property idTipo As Integer
        Public Property TipoExtendido As String
    End Class

    ''' <summary>
    ''' Built once for the class and shared by all callers. idTipo is the number kept in
    ''' TipoDocumento, and TipoExtendido is the text shown for it.
    ''' </summary>
    Public Shared ReadOnly Property ListaTiposDocumentos As IEnumerable = New List(Of TipoDocumentoApunte) From {
        New TipoDocumentoApunte With {.idTipo = 1, .TipoExtendido = "Factura emitida"},
        New TipoDocumentoApunte With {.idTipo = 2, .TipoExtendido = "Factura recibida"},
        New TipoDocumentoApunte With {.idTipo = 3, .TipoExtendido = "Recibo"},
        New TipoDocumentoApunte With {.idTipo = 4, .TipoExtendido = "Liquidación"},
        New TipoDocumentoApunte With {.idTipo = 5, .TipoExtendido = "Remesa"},
        New TipoDocumentoApunte With {.idTipo = 6, .TipoExtendido = "Otros"}}
End Class
