Imports System.Data.Entity
Imports bdGestionSeltefen
Partial Public Class UtilidadesXMLCorredores
#Region "Miembros"
#End Region
#Region "Estadística DGS"
    ''' <summary>
    ''' Builds one record per autonomous community by passing that community's province codes to
    ''' ObtieneDatosEstDGS, with no office or insurer filter.
    ''' </summary>
    Public Function devolverListadoComunidades() As List(Of DatosEstDGS)
        Dim Ret As New List(Of DatosEstDGS)
        ' Grouping by ComunidadAutonoma yields each community name once.
        Dim Com = (From x In bd.provincias
                      Group x By x.ComunidadAutonoma Into Group
                      Select Group.FirstOrDefault.ComunidadAutonoma).ToList
        For Each edb In Com
            Dim arrCodigos = (From x In bd.provincias
                               Where x.ComunidadAutonoma = edb
                               Select x.CodigoProvincia).ToList
            Dim DatosComu = ObtieneDatosEstDGS("", 0, arrCodigos)
            ' Communities with zero accrued premiums are left out of the list.
            If DatosComu.PrimasDevengadasTotal <> 0 Then Ret.Add(DatosComu)
        Next edb
        ' CodigoDGS here is the two-digit region code that ObtieneDatosEstDGS sets when provinces
        ' are given.
        Return (From x In Ret Order By x.ComunidadAutonoma, x.CodigoDGS).ToList
    End Function
    ''' <summary>
    ''' Works from rsa, the constructor's per-account groups of the year's entries, excluding
    ''' closing entries, on accounts starting with 6 or 7.
    ''' </summary>
    Public Function calcularContabilidad(listadoCodigos() As String) As Double
        Try
            Dim listaCon As New List(Of CuentaBalanceExplotacion)
            For Each edb In rsa
                Dim record As New CuentaBalanceExplotacion
                With record
                    ' Every entry in a group shares one account number, so the first entry
                    ' supplies the account data.
                    .Cuenta = edb.First.cuentas.NumeroCuenta
                    .Denominacion = edb.First.cuentas.Denominacion
                    ' Debit minus credit, negated for non-6 accounts so income shows positive: a 7
                    ' account with debit 10 and credit 110 gives 100.
                    .Importe =
                   (edb.Sum(Function(x) x.Debe) - edb.Sum(Function(x) x.Haber)) * If(.Cuenta.StartsWith("6"), 1, -1)
                    .Grupo = If(.Cuenta.StartsWith("6"), "GASTOS", "INGRESOS")
                End With
                listaCon.Add(record)
            Next
            ' The accounts under each code (e.g. 705 takes 7050xxxx) are summed; if none match, the result is 0.
            Return (From x In listaCon Where listadoCodigos.Any(Function(c) x.Cuenta.StartsWith(c))).Sum(Function(x) x.Importe)
        Catch
            Throw
        End Try
    End Function
#End Region
#Region "Estadística NAB"
#End Region
#Region "Estadística Mapfre"
#End Region
End Class
