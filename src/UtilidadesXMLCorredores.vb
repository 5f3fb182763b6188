' Declares the shared private state of a partial class: an Entity Framework context, lists of
' companias, receipts and policies, several integer ids, a year and four Double totals.
Imports System.Data.Entity
Imports bdGestionSeltefen
Imports System.Linq.Dynamic
Imports GestionSeltefen.Utilidades

Partial Public Class UtilidadesXMLCorredores
    Private lCias As List(Of companias)
    Private bd As gestionseltefenEntities

    Private RamosVida As List(Of Integer)
    Private idAgSevilla As Integer
    Private idAgAntequera As Integer
    Private idCobroCia As Integer
    Private idTRE, idTREX, idTRES As Integer
    Private AnnoAct As Integer

    Private PrimaTotalPF, PrimaTotalPJ, PrimaTotalNPPF, PrimaTotalNPPJ As Double

    Private lrs As List(Of vf_recibosextendidos)
    Private lpas As List(Of polizasagrario)
    ''' <summary>
    ''' Each group pairs one String key with the apuntes that share it.
    ''' </summary>
    Private rsa As List(Of IGrouping(Of String, apuntes))

End Class
