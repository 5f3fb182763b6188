Partial Public Class apuntesmodelo
    <Key> Public Property idApunteModelo As Integer
    Public Property Concepto As String
    Public Property Debe As Decimal
    Public Property Haber As Decimal
    Public Property idConcepto As Integer
    Public Property NumeroCuenta As String
    Public Property NumeroDocumento As String
    Public Property Orden As Integer
    ''' <summary>
    ''' Decimal? here, while apuntes stores TipoDocumento as Integer.
    ''' </summary>
    Public Property TipoDocumento As Decimal?
    ''' <summary>
    ''' Optional, so a model line may exist without a model entry; asientosmodelos is then Nothing.
    ''' </summary>
    Public Property idAsientoModelo As Integer?
    <ForeignKey("idAsientoModelo")> Public Overridable Property asientosmodelos As asientosmodelos
End Class
