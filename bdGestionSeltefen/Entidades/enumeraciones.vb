Partial Public Class enumeraciones
    ''' <summary>
    ''' Primary key; other classes point here through idTipo, idPuesto and idTipoLiquidacion.
    ''' </summary>
    <Key> Public Property idEnumeracion As Integer
    Public Property Codigo As String
    Public Property Descripcion As String
    Public Property Fecha1 As Date?
    Public Property Fecha2 As Date?
    ''' <summary>
    ''' Each value belongs to exactly one group, since this key is required.
    ''' </summary>
    Public Property idGrupoEnumeracion As Integer
    Public Property Oculto As Boolean
    Public Property Orden As Integer
    ''' <summary>
    ''' These are generic slots: four strings, one long string, four nullable Doubles and two
    ''' nullable dates, none of which has a meaning fixed in this class.
    ''' </summary>
    Public Property ValorAlfabetico1 As String
    Public Property ValorAlfabetico2 As String
    Public Property ValorAlfabetico3 As String
    Public Property ValorAlfabetico4 As String
    Public Property ValorAlfabeticoLargo As String
    Public Property ValorNumerico1 As Double?
    Public Property ValorNumerico2 As Double?
    Public Property ValorNumerico3 As Double?
    Public Property ValorNumerico4 As Double?
    <ForeignKey("idGrupoEnumeracion")> Public Overridable Property gruposenumeraciones As gruposenumeraciones
End Class
