Imports System.Linq.Dynamic

' Accounts of one or more fiscal years with their debit, credit and balance from the journal lines, at a level:
' the number of leading digits of the account number (the final accounts' length lists them one by one; a shorter
' level adds them up under that prefix). Not an entity set: computed here from cuentas and apuntes.
Partial Public Class vf_cuentas
    ''' <summary>
    ''' idCuenta is 0 on a grouped row whose prefix has no account of its own in that year.
    ''' </summary>
    Public Property idCuenta As Integer
    Public Property idEjercicio As Integer?
    Public Property NumeroCuenta As String
    Public Property Denominacion As String
    Public Property Mote As String
    Public Property Grupo1 As String
    Public Property Grupo2 As String
    Public Property Grupo3 As String
    Public Property Grupo4 As String
    Public Property TotalDebe As Decimal
    Public Property TotalHaber As Decimal
    Public Property TotalSaldo As Decimal
    ''' <summary>
    ''' Debit minus credit, counting only entries whose asiento is neither of type Cierre nor
    ''' Regularizacion, so it gives the balance before closing; TotalSaldo counts every entry.
    ''' </summary>
    Public Property TotalSaldoAntesCierre As Decimal

    ''' <summary>
    ''' Single-year shortcut with no filter expression.
    ''' </summary>
    Public Shared Function Obtiene_vf_cuentas(bd As gestionseltefenEntities, idEjercicio As Integer, Nivel As Integer) As List(Of vf_cuentas)
        Return Obtiene_vf_cuentas(bd, {idEjercicio}, Nivel, "")
    End Function

    Public Shared Function Obtiene_vf_cuentas(bd As gestionseltefenEntities, idsEjercicios As Integer(), Nivel As Integer, Where As String) As List(Of vf_cuentas)
        ' A Nothing array becomes an empty list, so no account matches and the result is empty.
        Dim ids = If(idsEjercicios, {}).ToList
        Dim cuentas = bd.cuentas.Where(Function(c) ids.Contains(c.idEjercicio)).ToList
        ' Sums debit and credit per account over all chosen years in one grouped query; accounts
        ' with no entries are absent from the dictionary and get 0 below.
        Dim sumas = (From a In bd.apuntes Where ids.Contains(a.cuentas.idEjercicio) Group a By a.idCuenta Into Debe = Sum(a.Debe), Haber = Sum(a.Haber)).ToList.ToDictionary(Function(x) x.idCuenta)
        Dim antes = (From a In bd.apuntes Where ids.Contains(a.cuentas.idEjercicio) AndAlso a.asientos.Tipo <> tiposasientos.Cierre AndAlso a.asientos.Tipo <> tiposasientos.Regularizacion
                     Group a By a.idCuenta Into Saldo = Sum(a.Debe - a.Haber)).ToList.ToDictionary(Function(x) x.idCuenta, Function(x) x.Saldo)
        Dim finales = cuentas.Select(Function(c)
                                         Dim s = If(sumas.ContainsKey(c.idCuenta), sumas(c.idCuenta), Nothing)
                                         Dim d = If(s Is Nothing, 0D, s.Debe), h = If(s Is Nothing, 0D, s.Haber)
                                         Return New vf_cuentas With {.idCuenta = c.idCuenta, .idEjercicio = c.idEjercicio, .NumeroCuenta = c.NumeroCuenta, .Denominacion = c.Denominacion, .Mote = c.Mote,
                                             .TotalDebe = d, .TotalHaber = h, .TotalSaldo = d - h, .TotalSaldoAntesCierre = If(antes.ContainsKey(c.idCuenta), antes(c.idCuenta), 0D)}
                                     End Function).ToList
        Dim r As List(Of vf_cuentas)
        ' A Nivel of 0 or less returns every account as it is; if no account is longer than Nivel,
        ' only accounts exactly Nivel long are kept, so Nivel 4 with numbers of 3 and 4 digits
        ' keeps only the 4-digit ones.
        If Nivel <= 0 OrElse finales.All(Function(c) (If(c.NumeroCuenta, "")).Length <= Nivel) Then
            r = finales.Where(Function(c) (If(c.NumeroCuenta, "")).Length = Nivel OrElse Nivel <= 0).ToList
        Else
            ' Otherwise accounts shorter than Nivel are dropped and the rest are summed per year
            ' and prefix: with Nivel 3, accounts 57200001 and 57200002 of one year become one row
            ' 572 whose totals are their sums, named after that year's own account 572 if it
            ' exists.
            r = finales.Where(Function(c) (If(c.NumeroCuenta, "")).Length >= Nivel).GroupBy(Function(c) New With {Key c.idEjercicio, Key .Prefijo = c.NumeroCuenta.Substring(0, Nivel)}).Select(Function(g)
                    Dim propia = cuentas.FirstOrDefault(Function(c) c.idEjercicio = g.Key.idEjercicio AndAlso c.NumeroCuenta = g.Key.Prefijo)
                    Return New vf_cuentas With {.idCuenta = If(propia Is Nothing, 0, propia.idCuenta), .idEjercicio = g.Key.idEjercicio, .NumeroCuenta = g.Key.Prefijo,
                        .Denominacion = If(propia Is Nothing, "", propia.Denominacion), .Mote = If(propia Is Nothing, "", propia.Mote),
                        .TotalDebe = g.Sum(Function(c) c.TotalDebe), .TotalHaber = g.Sum(Function(c) c.TotalHaber), .TotalSaldo = g.Sum(Function(c) c.TotalSaldo),
                        .TotalSaldoAntesCierre = g.Sum(Function(c) c.TotalSaldoAntesCierre)}
                End Function).ToList
        End If
        For Each c In r
            Dim n = If(c.NumeroCuenta, "")
            ' Left returns the whole string when it is shorter, so a 3-digit account has Grupo4
            ' equal to Grupo3.
            c.Grupo1 = Left(n, 1) : c.Grupo2 = Left(n, 2) : c.Grupo3 = Left(n, 3) : c.Grupo4 = Left(n, 4)
        Next
        ' Where is a Dynamic LINQ expression over vf_cuentas properties, applied after grouping,
        ' so it filters the final rows, for example TotalSaldo != 0.
        If Not String.IsNullOrWhiteSpace(Where) Then r = r.AsQueryable.Where(Where).ToList
        Return r.OrderBy(Function(c) c.NumeroCuenta).ThenBy(Function(c) c.idEjercicio).ToList
    End Function
End Class
