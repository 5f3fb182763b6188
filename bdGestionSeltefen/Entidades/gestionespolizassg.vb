Imports System.Xml.Serialization

Partial Public Class gestionespolizassg
    ''' <summary>
    ''' Primary key. idPoliza is required, so each note belongs to one policy.
    ''' </summary>
    <Key> Public Property idGestion As Integer
    Public Property idTipo As Integer
    Public Property idUsuario As Integer?
    Public Property idPoliza As Integer
    Public Property Fecha As Date
    Public Property Descripcion As String
    ''' <summary>
    ''' XmlIgnore on both sides stops XML serialization from following a note back to its policy and
    ''' from the policy on to its notes.
    ''' </summary>
    <XmlIgnore> <ForeignKey("idPoliza")> Public Overridable Property polizassg As polizassg
End Class

' The policy's notes, the policy screen's "Gestiones" tab.
Partial Public Class polizassg
    <XmlIgnore> <InverseProperty("polizassg")> Public Overridable Property gestionespolizassg As ICollection(Of gestionespolizassg) = New HashSet(Of gestionespolizassg)
End Class
