Partial Public Class siniestros
    ''' <summary>
    ''' Exposes idPoliza as nullable: a stored 0 reads as Nothing, and setting Nothing stores 0. For
    ''' example, assigning Nothing and reading back gives Nothing, while idPoliza holds 0.
    ''' </summary>
    <NotMapped> Public Property idPoliza_Nulable As Integer?
        Get
            Return If(idPoliza = 0, CType(Nothing, Integer?), idPoliza)
        End Get
        Set(value As Integer?)
            idPoliza = value.GetValueOrDefault()
        End Set
    End Property

    ''' <summary>
    ''' Clears only the counterpart's temporary fields. The workshop's temporary fields are cleared
    ''' separately by ReiniciaValoresTMPTaller.
    ''' </summary>
    Public Sub ReiniciaValoresTMPContrario()
        CifContrarioTmp = Nothing
        RazonSocialContrarioTmp = Nothing
        DomicilioContrarioTmp = Nothing
        CodigoPostalContrarioTmp = Nothing
        CodigoPoblacionContrarioTmp = Nothing
        EmailContrarioTmp = Nothing
        TelefonoContrario1Tmp = Nothing
        TelefonoContrario2Tmp = Nothing
    End Sub

    Public Sub ReiniciaValoresTMPTaller()
        CifTallerTmp = Nothing
        RazonSocialTallerTmp = Nothing
        DomicilioTallerTmp = Nothing
        CodigoPostalTallerTmp = Nothing
        CodigoPoblacionTallerTmp = Nothing
        EmailTallerTmp = Nothing
        TelefonoTallerTmp = Nothing
    End Sub
End Class

Partial Public Class recibos
    ''' <summary>
    ''' Unlike the other _Nulable wrappers, this one passes the value straight through with no
    ''' 0-to-Nothing mapping, so a stored 0 reads as 0.
    ''' </summary>
    <NotMapped> Public Property idAgente_Nulable As Integer?
        Get
            Return idAgente
        End Get
        Set(value As Integer?)
            idAgente = value
        End Set
    End Property
End Class

Partial Public Class facturasrecibidas
    ''' <summary>
    ''' Same 0/Nothing mapping as idPoliza_Nulable, applied to idProveedor.
    ''' </summary>
    <NotMapped> Public Property idProveedor_Nulable As Integer?
        Get
            Return If(idProveedor = 0, CType(Nothing, Integer?), idProveedor)
        End Get
        Set(value As Integer?)
            idProveedor = value.GetValueOrDefault()
        End Set
    End Property
End Class
