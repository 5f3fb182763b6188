' Shows a trial balance of sums and balances, grouping accounting entries by the first N digits of
' the account number, where N is read from the control's extra parameters. ObtieneBD creates the
' database context and keeps it in bd, which every other member queries, so it must run before
' Cargado, the search or a row link. Cargado sets the level and default dates. The search button
' goes through ObtieneApuntesAsync to ObtieneApuntes, which sums debit and credit for the range,
' cumulatively, and per calendar quarter, then binds the rows to the grid.
Imports tsWPF
Imports bdGestionSeltefen
Imports System.Threading.Tasks
Imports System.Windows
Imports DevExpress.Xpf.Core
Public Class ucBalanceSumasYSaldos
    Inherits tsUserControl

    Dim TotalGastos As Double
    Dim TotalIngresos As Double
    ''' <summary>
    ''' Shared context for all queries here; it is assigned only in ObtieneBD.
    ''' </summary>
    Dim bd As gestionseltefenEntities
    ''' <summary>
    ''' Account-number length used for grouping, the title and the identifier; it is 0 until Cargado
    ''' runs.
    ''' </summary>
    Dim _Nivel As Integer
    Public Overrides ReadOnly Property idRegistroAplicacionActual As String
        Get
            ' The level is appended so each digit level gets its own identifier, e.g. level 4
            ' gives "BalanceSumasYSaldos4".
            Return "BalanceSumasYSaldos" & _Nivel.ToString()
        End Get
    End Property
    Public Overrides ReadOnly Property DescripcionRegistro As String
        Get
            Return "Cuentas"
        End Get
    End Property

    Public Overrides ReadOnly Property NombreTablaBase As String
        Get
            Return "Cuentas"
        End Get
    End Property

    Public Overrides Sub EstableceDataContextSecundarios(Optional Background As Boolean = False)

    End Sub
    Public Overrides Sub EstableceTitulo()
        docPanel.Caption = "Balance de Sumas y Saldos (" & _Nivel.ToString() & " DÍGITOS)"
    End Sub
    Public Overrides Sub Cargado()
        ' The level comes from OtrosParametros through Rutinas.Ttagi with the "OPAR" tag and "|"
        ' separator.
        _Nivel = Rutinas.Ttagi(OtrosParametros, "OPAR", "|")
        ' The descending order here does not matter, because both defaults below re-sort the list.
        Dim lej = (From x In bd.ejercicioscontables Order By x.FechaInicio Descending).ToList()
        ' The default start is the earliest start among fiscal years with no closing date. First
        ' throws if no year is open.
        deFechaInicio.EditValue = (lej.Where(Function(x) x.FechaCierre Is Nothing)).OrderBy(Function(x) x.FechaInicio).First.FechaInicio
        ' The default end is the latest end among open years, so with two open years the range
        ' spans both.
        deFechaFin.EditValue = (lej.Where(Function(x) x.FechaCierre Is Nothing)).OrderByDescending(Function(x) x.FechaFin).First.FechaFin
    End Sub
    Public Overrides Function EstableceDCPrincipal(Optional Background As Boolean = False, Optional FuerzaNuevo As Boolean = False, Optional Refrescar As Boolean = False) As Comun.EstadosAplicacion
        ' Nothing loads here; data is fetched only when a search runs.
        Return Comun.EstadosAplicacion.Correcto
    End Function


    Public Overrides Function ObtieneBD() As Object
        ' The new context replaces bd, so later queries use it.
        bd = gestionseltefenEntities.NuevoContexto(False, False, True, Nothing, True, Nothing)
        Return bd
    End Function

    Public Overrides Function ObtienePermisos() As tsWPF.Permisos
        Dim p = Utilidades.ObtienePermisos(bd, "AP.CONTABILIDAD", Utilidades.dsc.idUsuario)
        ' Deletion is turned off whatever the user's accounting permissions allow.
        p.Eliminar = False
        Return p
    End Function
    Public Sub New()

        ' Llamada necesaria para el diseñador.
        InitializeComponent()
        ' Agregue cualquier inicialización después de la llamada a InitializeComponent().

    End Sub
    ''' <summary>
    ''' Returns one row per account number, or per account prefix, ordered by account. In the
    ''' background, a failure is retried so that up to four attempts run in all; in the foreground
    ''' the first failure is thrown.
    ''' </summary>
    Public Function ObtieneApuntes(BackGround As Boolean, ByVal FechaInicio As DateTime, ByVal FechaFin As DateTime, Nivel As Integer, IncluirAsientoRegularizacion As Boolean) As List(Of CuentaBalanceSumasYSaldos)
        Dim Reintentos As Integer = 0
        Dim LCB As New List(Of CuentaBalanceSumasYSaldos)
        Do
            Try
                ' Accounts of exactly Nivel digits whose fiscal year contains the start date or
                ' begins inside the range. They are used only to look up names.
                Dim lcuentas = (From x In bd.cuentas Where ((x.ejercicioscontables.FechaInicio <= FechaInicio And FechaInicio <= x.ejercicioscontables.FechaFin) _
                                OrElse (FechaInicio <= x.ejercicioscontables.FechaInicio And FechaFin >= x.ejercicioscontables.FechaInicio)) _
                                And x.NumeroCuenta.Length = Nivel).ToList
                ' The quarters always belong to the start date's year, so a range crossing years
                ' only gets quarterly figures for its first year.
                Dim fiT1 As New DateTime(FechaInicio.Year, 1, 1)
                Dim fiT2 As New DateTime(FechaInicio.Year, 4, 1)
                Dim fiT3 As New DateTime(FechaInicio.Year, 7, 1)
                Dim fiT4 As New DateTime(FechaInicio.Year, 10, 1)

                Dim ffT1 As New DateTime(FechaInicio.Year, 3, 31)
                Dim ffT2 As New DateTime(FechaInicio.Year, 6, 30)
                Dim ffT3 As New DateTime(FechaInicio.Year, 9, 30)
                Dim ffT4 As New DateTime(FechaInicio.Year, 12, 31)

                ' Entries are loaded up to the later of Dec 31 of the start year and FechaFin. For
                ' example, with 2024-01-01 to 2024-05-31, entries up to 2024-12-31 are read, so T3
                ' and T4 are filled while Debe and Haber stop at May 31.
                Dim FechaFinCalculos = If(ffT4 > FechaFin, ffT4, FechaFin)
                ' Level 8 groups by the full account number; any other level groups by a prefix.
                If Nivel = 8 Then

                    ' Cumulative totals count from Jan 1 of the start year, not from the fiscal
                    ' year's start.
                    Dim FI As New DateTime(FechaInicio.Year, 1, 1)

                    Dim qapuntes As IQueryable(Of apuntes)
                    ' When the flag is false, entries whose entry type is Regularizacion are left
                    ' out.
                    If IncluirAsientoRegularizacion Then
                        qapuntes = bd.apuntes.Include("asientos").AsQueryable()
                    Else
                        qapuntes = bd.apuntes.Include("asientos").Where(Function(x) x.asientos.Tipo <> tiposasientos.Regularizacion)
                    End If
                    ' ToList runs the database query, so the grouping and sums below run in
                    ' memory.
                    Dim lapuntes = qapuntes.Where(Function(x) x.asientos.Fecha >= FI AndAlso x.asientos.Fecha <= FechaFinCalculos).ToList
                    Dim agr = lapuntes.GroupBy(Function(x) New With {Key .Cta = x.cuentas.NumeroCuenta})


                    ' Debe and Haber cover only the selected range. The Acumulado fields run from
                    ' FI to FechaFin, and each T field covers its quarter. The name is Nothing
                    ' when no Nivel-digit account matches.
                    LCB = (From g In agr Select New CuentaBalanceSumasYSaldos With {
                                                                         .Cuenta = g.Key.Cta,
                                                                         .Denominacion = (From x In lcuentas Where x.NumeroCuenta = g.Key.Cta).FirstOrDefault?.Denominacion,
                                                     .Debe = (From x In g Where x.asientos.Fecha >= FechaInicio AndAlso x.asientos.Fecha <= FechaFin Select x.Debe).Sum,
                                                                .Haber = (From x In g Where x.asientos.Fecha >= FechaInicio AndAlso x.asientos.Fecha <= FechaFin Select x.Haber).Sum,
                                                                .DebeAcumulado = (From x In g Where x.asientos.Fecha <= FechaFin Select x.Debe).Sum,
                                                                .HaberAcumulado = (From x In g Where x.asientos.Fecha <= FechaFin Select x.Haber).Sum,
                                                                .DebeT1 = (From x In g Where x.asientos.Fecha >= fiT1 AndAlso x.asientos.Fecha <= ffT1 Select x.Debe).Sum,
                                                                .HaberT1 = (From x In g Where x.asientos.Fecha >= fiT1 AndAlso x.asientos.Fecha <= ffT1 Select x.Haber).Sum,
                                                                .DebeT2 = (From x In g Where x.asientos.Fecha >= fiT2 AndAlso x.asientos.Fecha <= ffT2 Select x.Debe).Sum,
                                                                .HaberT2 = (From x In g Where x.asientos.Fecha >= fiT2 AndAlso x.asientos.Fecha <= ffT2 Select x.Haber).Sum,
                                                                .DebeT3 = (From x In g Where x.asientos.Fecha >= fiT3 AndAlso x.asientos.Fecha <= ffT3 Select x.Debe).Sum,
                                                                .HaberT3 = (From x In g Where x.asientos.Fecha >= fiT3 AndAlso x.asientos.Fecha <= ffT3 Select x.Haber).Sum,
                                                                .DebeT4 = (From x In g Where x.asientos.Fecha >= fiT4 AndAlso x.asientos.Fecha <= ffT4 Select x.Debe).Sum,
                                                                .HaberT4 = (From x In g Where x.asientos.Fecha >= fiT4 AndAlso x.asientos.Fecha <= ffT4 Select x.Haber).Sum
                                                                }
                                                         ).OrderBy(Function(x) x.Cuenta).ToList
                Else

                    Dim FI As New DateTime(FechaInicio.Year, 1, 1)

                    Dim qapuntes As IQueryable(Of apuntes)
                    If IncluirAsientoRegularizacion Then
                        qapuntes = bd.apuntes.Include("asientos").AsQueryable()
                    Else
                        qapuntes = bd.apuntes.Include("asientos").Where(Function(x) x.asientos.Tipo <> tiposasientos.Regularizacion)
                    End If
                    Dim lapuntes = qapuntes.Where(Function(x) x.asientos.Fecha >= FI And x.asientos.Fecha <= FechaFinCalculos).ToList
                    ' Every loaded account number must have at least Nivel characters, or
                    ' Substring throws and the error reaches the catch. With Nivel 3, account
                    ' 43000001 falls in group 430.
                    Dim agr = lapuntes.GroupBy(Function(x) New With {Key .CtaSuperior = x.cuentas.NumeroCuenta.Substring(0, Nivel)})


                    LCB = (From g In agr Select New CuentaBalanceSumasYSaldos With {
                                                                         .Cuenta = g.Key.CtaSuperior,
                                                                         .Denominacion = (From x In lcuentas Where x.NumeroCuenta = g.Key.CtaSuperior).FirstOrDefault?.Denominacion,
                                                     .Debe = (From x In g Where x.asientos.Fecha >= FechaInicio AndAlso x.asientos.Fecha <= FechaFin Select x.Debe).Sum,
                                                                .Haber = (From x In g Where x.asientos.Fecha >= FechaInicio AndAlso x.asientos.Fecha <= FechaFin Select x.Haber).Sum,
                                                                .DebeAcumulado = (From x In g Where x.asientos.Fecha <= FechaFin Select x.Debe).Sum,
                                                                .HaberAcumulado = (From x In g Where x.asientos.Fecha <= FechaFin Select x.Haber).Sum,
                                                                .DebeT1 = (From x In g Where x.asientos.Fecha >= fiT1 AndAlso x.asientos.Fecha <= ffT1 Select x.Debe).Sum,
                                                                .HaberT1 = (From x In g Where x.asientos.Fecha >= fiT1 AndAlso x.asientos.Fecha <= ffT1 Select x.Haber).Sum,
                                                                .DebeT2 = (From x In g Where x.asientos.Fecha >= fiT2 AndAlso x.asientos.Fecha <= ffT2 Select x.Debe).Sum,
                                                                .HaberT2 = (From x In g Where x.asientos.Fecha >= fiT2 AndAlso x.asientos.Fecha <= ffT2 Select x.Haber).Sum,
                                                                .DebeT3 = (From x In g Where x.asientos.Fecha >= fiT3 AndAlso x.asientos.Fecha <= ffT3 Select x.Debe).Sum,
                                                                .HaberT3 = (From x In g Where x.asientos.Fecha >= fiT3 AndAlso x.asientos.Fecha <= ffT3 Select x.Haber).Sum,
                                                                .DebeT4 = (From x In g Where x.asientos.Fecha >= fiT4 AndAlso x.asientos.Fecha <= ffT4 Select x.Debe).Sum,
                                                                .HaberT4 = (From x In g Where x.asientos.Fecha >= fiT4 AndAlso x.asientos.Fecha <= ffT4 Select x.Haber).Sum
                                                                }
                                                         ).OrderBy(Function(x) x.Cuenta).ToList
                End If
                ' Leaves the retry loop after a successful build.
                Exit Do
            Catch ex As Exception
                ' With Reintentos above 3 the error is rethrown, so the fourth background failure
                ' ends the loop. There is no wait between attempts.
                If Not BackGround Then
                    Throw New Exception(ex.Message, ex)
                Else
                    Reintentos += 1
                    If Reintentos > 3 Then
                        Throw New Exception(ex.Message, ex)
                    End If
                End If
            End Try


        Loop
        Return LCB


    End Function
    Private Sub Nuevo() Handles MyBase.BotonNuevoPulsado
        ' Opens an empty account editor.
        FuncionesDinamicas.AbrirAp(New ucCuenta(Nothing), OtrosParametros)

    End Sub
    Private Sub ApLineas_Enlazar(Celda As DevExpress.Xpf.Grid.EditGridCellData, Defecto As Boolean) Handles Me.Enlazar
        ' The row is a balance line: its account is the one with that number in the fiscal year of
        ' the start date. A summed group with no account of its own opens nothing.
        Dim numeroCuenta = DirectCast(gc.CurrentItem, CuentaBalanceSumasYSaldos).Cuenta
        ' The start date picks the fiscal year, because the same account number can exist in
        ' several years.
        Dim FechaInicio As DateTime = deFechaInicio.EditValue
        ' The lookup runs on the database through bd.
        Dim cuenta = bd.cuentas.FirstOrDefault(Function(x) x.NumeroCuenta = numeroCuenta AndAlso x.ejercicioscontables.FechaInicio <= FechaInicio AndAlso FechaInicio <= x.ejercicioscontables.FechaFin)
        If cuenta Is Nothing Then Exit Sub
        Dim idCuenta = cuenta.idCuenta
        Dim us As New ucCuenta(idCuenta)
        ' The editor opens with the found account's id.
        FuncionesDinamicas.AbrirAp(New ucCuenta(idCuenta), OtrosParametros)

    End Sub


    Private Sub BtBuscar_Click(sender As Object, e As RoutedEventArgs)
        ' A foreground search validates the dates and runs the query on the UI thread behind a
        ' splash screen.
        ObtieneApuntesAsync(bd, False)
    End Sub

    ''' <summary>
    ''' As an Async Sub, it catches every error itself so none escapes to the caller. On the
    ''' background path, a missing date skips the query and binds an empty list.
    ''' </summary>
    Public Async Sub ObtieneApuntesAsync(bd As gestionseltefenEntities, Background As Boolean)
        Try
            Dim LCB As New List(Of CuentaBalanceSumasYSaldos)
            Dim FechaInicio As DateTime? = deFechaInicio.EditValue
            Dim FechaFin As DateTime? = deFechaFin.EditValue
            If Background Then
                If FechaInicio IsNot Nothing AndAlso FechaFin IsNot Nothing Then
                    Me.ContenedorAplicacion.IsEnabled = False
                    ' The checkbox is read on the UI thread before Task.Run, because the worker
                    ' cannot touch controls.
                    Dim IncluirAsientoRegularizacion As Boolean = cbIncluirAsientoApertura.IsChecked
                    Await Task.Run(Sub()
                                       LCB = ObtieneApuntes(Background, FechaInicio, FechaFin, _Nivel, IncluirAsientoRegularizacion)
                                   End Sub)
                End If
            Else
                If FechaInicio Is Nothing OrElse FechaFin Is Nothing Then
                    DXMessageBox.Show("Las fechas de inicio y fin son obligatorias", "Atención")
                Else
                    ' The warning matches the quarter dates, which come from the start year only.
                    If FechaInicio.Value.Year <> FechaFin.Value.Year Then
                        DXMessageBox.Show("Atención los ejercicios contables desde la fecha de inicio a la de fin son diferentes por lo que los datos trimestrales solo serán del primer año", "Atención")
                    End If
                    If Not DXSplashScreen.IsActive Then
                        DXSplashScreen.Show(Of SplashScreenJalberen)()
                    End If
                    DXSplashScreen.SetState("Buscando Apuntes ...")
                    ' The checkbox value sets whether Regularizacion entries are included.
                    LCB = ObtieneApuntes(Background, FechaInicio, FechaFin, _Nivel, cbIncluirAsientoApertura.IsChecked)

                End If

            End If


            ' The same list feeds both the grid and the DataContext bindings.
            gc.ItemsSource = LCB
            Me.DataContext = LCB


            gc.ExpandAllGroups()
        Catch EX As Exception
            ' The splash is closed before the error box so it does not stay over it.
            If DXSplashScreen.IsActive Then
                DXSplashScreen.Close()
            End If
            DXMessageBox.Show(EX.Message, "Error")
        Finally
            ' This runs on every path, including the foreground one that never disabled the
            ' container.
            Me.ContenedorAplicacion.IsEnabled = True
            If DXSplashScreen.IsActive Then
                DXSplashScreen.Close()
            End If
        End Try


    End Sub

End Class
