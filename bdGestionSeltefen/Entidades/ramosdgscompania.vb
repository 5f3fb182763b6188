Partial Public Class ramosdgscompania
    <Key> Public Property idRamoDGSCompania As Integer
    Public Property CodigoEntidad As String
    ''' <summary>
    ''' idRamoSeltefen is a required plain integer with no navigation. idCompania is optional and
    ''' linked to companias.
    ''' </summary>
    Public Property idRamoSeltefen As Integer
    Public Property idCompania As Integer?
    <ForeignKey("idCompania")> Public Overridable Property companias As companias
End Class
