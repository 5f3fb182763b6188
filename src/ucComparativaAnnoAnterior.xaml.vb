' A WPF user control that compares insurance receipts of the last year with those of the year
' before, one row per registration (Matricula), relative to the date in teFecha.
' ObtieneRecibosAsync checks that date and runs ObtieneRecibos, either on a background task with
' ContenedorAplicacion disabled or on the UI thread behind a splash screen. It then binds the
' resulting list to gc and to DataContext. ObtieneRecibos and ObtienePermisos both read the bd
' field, so they rely on ObtieneBD having assigned it first.
Imports bdGestionSeltefen
Imports System.Data.Entity
Imports System.Windows
Imports tsWPF
Imports DevExpress.Xpf.Core
Imports DevExpress.Xpf.Grid
Imports DevExpress.Xpf.LayoutControl
Imports DevExpress.Xpf.Docking
Imports DevExpress.Xpf.Accordion

Imports System.Linq.Dynamic
Imports bdGestionSeltefen.Utilidades
Imports System.Windows.Controls.Primitives

Public Class ucComparativaAnnoAnterior
    Inherits tsUserControl

    '#Region "Heredados obligatorios"
    Public Overrides ReadOnly Property idRegistroAplicacionActual As String
        Get
            Return "ListadoComparativaAñoanterior"
        End Get
    End Property
    Public Overrides ReadOnly Property DescripcionRegistro() As String
        Get
            Return "Recibos"
        End Get
    End Property

    Private ReadOnly Property IAplicacion_NombreTablaBase As String
        Get
            Return "recibos"
        End Get
    End Property
    Public Overrides ReadOnly Property NombreTablaBase() As String
        Get
            Return "recibos"
        End Get
    End Property

    ''' <summary>
    ''' Left empty, so no secondary data contexts are loaded.
    ''' </summary>
    Public Overrides Sub EstableceDataContextSecundarios(Optional Background As Boolean = False)
    End Sub

    Public Overrides Sub EstableceTitulo()
        docpanel.Caption = "Comparativa de recibos con año anterior"
    End Sub


    Public Overrides Sub Cargado()
        HabilitarRefresco = False
        ' Setting the date to today gives the search its required date from the start.
        teFecha.EditValue = Today
    End Sub

    '#Region "Control de Botones"
    Private Sub Nuevo() Handles MyBase.BotonNuevoPulsado
        AbrirAp(New ucRecibo, "")
    End Sub

    '#End Region

    Public Overrides Function EstableceDCPrincipal(Optional Background As Boolean = False, Optional FuerzaNuevo As Boolean = False, Optional Refrescar As Boolean = False) As Comun.EstadosAplicacion

        Try

            ' A background refresh reloads only when the grid already holds data, and a forced
            ' refresh always reloads. A first call with neither flag loads nothing, so the initial
            ' list waits for the search button.
            If (Background AndAlso Not gc.ItemsSource Is Nothing) Or Refrescar Then

                ' ObtieneRecibosAsync is an Async Sub, so it returns at its first Await. Its
                ' errors are handled by its own Try, and Normal is returned before a background
                ' load ends.
                ObtieneRecibosAsync(bd, Background)

            End If

        Catch ex As Exception

            ErrorNoControladoAp(Me, ex)
            If DXSplashScreen.IsActive Then DXSplashScreen.Close()

            DXMessageBox.Show(ex.Message, "Error")

        End Try

        Return Comun.EstadosAplicacion.Normal

    End Function

    '#End Region
    Dim bd As gestionseltefenEntities


    '#Region "Control de BDs"

    Public Overrides Function ObtieneBD() As Object
        ' A new context is stored in bd, and every later query here runs on it.
        bd = gestionseltefenEntities.NuevoContexto
        Return bd
    End Function

    'Vuelta a exceptuar el permiso de modificar que se justificó siendo responsable en la anterior versión
    Public Overrides Function ObtienePermisos() As tsWPF.Permisos

        ' The stored permissions for "AP.SEG-GENERALES" are looked up for the current user through
        ' bd.
        Dim P As tsWPF.Permisos = Utilidades.ObtienePermisos(bd, "AP.SEG-GENERALES", dsc.idUsuario)
        P.Modificar = False
        ' Whatever the stored entry grants, delete is also cleared before returning.
        P.Eliminar = False
        Return P

    End Function

    '#End Region

    Public Sub New()
        ' Llamada necesaria para diseñador.
        InitializeComponent()

        ' Agregue cualquier inicialización después de la llamada a InitializeComponent().

    End Sub

    Public Function ObtieneRecibos(ByRef Background As Boolean, Fecha As DateTime) As List(Of ComparativaRecibo)

        Dim ListaResultados As New List(Of ComparativaRecibo)

        Try

            ' The current period runs from after fa up to Fecha. The previous period runs from fa2
            ' up to and including fa, so a receipt dated exactly one year before Fecha counts as
            ' previous.
            Dim fa As Date = Fecha.AddYears(-1)
            Dim fa2 As Date = Fecha.AddYears(-2)

            ' Only receipts without FechaBaja and with a non-empty registration, effective within
            ' two years up to Fecha, are loaded. ToList materializes them once, so the grouping
            ' and splits below run in memory.
            Dim RecibosActual = (From x In bd.vf_recibosextendidos Where x.FechaBaja Is Nothing AndAlso x.Matricula IsNot Nothing AndAlso x.Matricula <> "" AndAlso x.FechaEfecto >= fa2 AndAlso x.FechaEfecto <= Fecha).ToList

            Dim SumaTotales As Double? = RecibosActual.Sum(Function(x) x.TotalRecibo)
            Dim SumaTotalesComision As Double? = RecibosActual.Sum(Function(x) x.TotalComision)

            Dim Pp As Double? = (From x In RecibosActual Where x.FechaEfecto > fa).Sum(Function(c) c.TotalRecibo)
            Dim PpA As Double? = (From x In RecibosActual Where x.FechaEfecto <= fa).Sum(Function(c) c.TotalRecibo)
            ' Each registration group yields exactly one result row.
            Dim divRecibosActual = RecibosActual.GroupBy(Function(x) x.Matricula).ToList

            For Each Recibo In divRecibosActual
                Dim RecibosActual1 = (From x In Recibo Where x.FechaEfecto > fa).ToList
                Dim RecibosAnteriores = (From x In Recibo Where x.FechaEfecto <= fa).ToList

                Dim Nuevo As New ComparativaRecibo

                With Nuevo

                    ' With both periods present and a single idCompania across the whole group,
                    ' the row is CARTERA; with more companies it is CAMBIO CÍA. For example,
                    ' previous company A and current A plus B gives two companies, so the row is
                    ' CAMBIO CÍA. With only current receipts the row is PRODUCCIÓN, and with only
                    ' previous ones it is CARTERA PERDIDA.
                    If RecibosActual1.Count > 0 Then
                        If RecibosAnteriores.Count > 0 Then
                            If Recibo.GroupBy(Function(x) x.idCompania).Count = 1 Then
                                .Tipo = "CARTERA"
                                .NumeroPolizaAnterior = RecibosAnteriores.OrderByDescending(Function(x) x.FechaEfecto).First.NumeroPoliza
                            Else
                                .Tipo = "CAMBIO CÍA"
                                .NumeroPolizaAnterior = RecibosAnteriores.OrderByDescending(Function(x) x.FechaEfecto).First.NumeroPoliza
                            End If
                            ' With several previous receipts the code shows "VARIOS". With exactly
                            ' one, the ordering just picks that single receipt.
                            .CodigoReciboAnterior = If(RecibosAnteriores.Count = 1, RecibosAnteriores.OrderByDescending(Function(x) x.FechaEfecto).First.CodigoRecibo(), "VARIOS")
                            ' A receipt without total or commission counts 0. AwayFromZero rounds
                            ' 2.345 up to 2.35, not to the even 2.34.
                            .TotalReciboAnterior = Math.Round(RecibosAnteriores.Sum(Function(x) x.TotalRecibo.GetValueOrDefault), 2, MidpointRounding.AwayFromZero)
                            .TotalComisionAnterior = Math.Round(RecibosAnteriores.Sum(Function(x) x.TotalComision.GetValueOrDefault), 2, MidpointRounding.AwayFromZero)
                        Else
                            .Tipo = "PRODUCCIÓN"
                        End If
                        ' The current receipt code follows the same single-or-"VARIOS" rule, and
                        ' the policy number comes from the latest current receipt.
                        .CodigoRecibo = If(RecibosActual1.Count = 1, RecibosActual1.OrderByDescending(Function(x) x.FechaEfecto).First.CodigoRecibo(), "VARIOS")
                        .NumeroPoliza = RecibosActual1.OrderByDescending(Function(x) x.FechaEfecto).First.NumeroPoliza
                        .TotalRecibo = Math.Round(RecibosActual1.Sum(Function(x) x.TotalRecibo.GetValueOrDefault), 2, MidpointRounding.AwayFromZero)
                        .TotalComision = Math.Round(RecibosActual1.Sum(Function(x) x.TotalComision.GetValueOrDefault), 2, MidpointRounding.AwayFromZero)
                    Else
                        ' A lost portfolio has no current side, so that side is blanked and
                        ' zeroed.
                        .NumeroPoliza = ""
                        .CodigoRecibo = ""
                        .TotalComision = 0
                        .TotalRecibo = 0

                        ' A group always has at least one receipt, so reaching this branch means
                        ' RecibosAnteriores is non-empty and First finds an element.
                        .NumeroPolizaAnterior = RecibosAnteriores.OrderByDescending(Function(x) x.FechaEfecto).First.NumeroPoliza
                        .CodigoReciboAnterior = If(RecibosAnteriores.Count = 1, RecibosAnteriores.OrderByDescending(Function(x) x.FechaEfecto).First.CodigoRecibo(), "VARIOS")
                        .TotalReciboAnterior = Math.Round(RecibosAnteriores.Sum(Function(x) x.TotalRecibo.GetValueOrDefault), 2, MidpointRounding.AwayFromZero)
                        .TotalComisionAnterior = Math.Round(RecibosAnteriores.Sum(Function(x) x.TotalComision.GetValueOrDefault), 2, MidpointRounding.AwayFromZero)

                        .Tipo = "CARTERA PERDIDA"
                    End If

                    ' Holder, company, agent and the other descriptive fields come from the
                    ' group's most recent receipt in either period. For CAMBIO CÍA, this means the
                    ' company shown is that of the latest receipt.
                    Dim a = Recibo.OrderByDescending(Function(x) x.FechaEfecto).First

                    .Tomador = a.Tomador
                    .CIFTomador = a.CIFTomador
                    .Matricula = a.Matricula
                    .FechaEfecto = a.FechaEfecto

                    .Compania = a.Compania

                    .Agente = a.Agente
                    .SubAgente = a.SubAgente
                    .Ramo = a.Ramo

                    .BienesAsegurados = a.BienesAsegurados

                    .Oficina = a.Oficina

                End With

                ListaResultados.Add(Nuevo)

            Next

            Return ListaResultados

        Catch ex As Exception

            ' The rethrown exception keeps the same message and carries the original as its inner
            ' exception.
            Throw New Exception(ex.Message, ex)

        End Try

    End Function

    Private Sub BtBuscar_Click(sender As Object, e As RoutedEventArgs)
        ' The button always takes the foreground path, with the splash screen shown.
        ObtieneRecibosAsync(bd, False)
    End Sub

    Public Async Sub ObtieneRecibosAsync(bd As gestionseltefenEntities, Background As Boolean)

        Try

            Dim ListaResultados As New List(Of ComparativaRecibo)

            Dim Fecha As Date? = Nothing

            ' Assigning EditValue to a Date? converts it. A value that is not a date throws, and
            ' the Catch below reports it.
            If teFecha.EditValue IsNot Nothing Then Fecha = teFecha.EditValue

            If Not Fecha.HasValue Then

                DXMessageBox.Show("La fecha es obligatoria")

                ' An early exit still runs Finally, so the container is re-enabled and any splash
                ' is closed.
                Exit Sub

            End If

            If Background Then

                ContenedorAplicacion.IsEnabled = False
                ' The query, including its use of bd, runs on a pool thread, and the lambda writes
                ' the captured ListaResultados. After the Await, code resumes on the UI context,
                ' so setting gc.ItemsSource happens on the UI thread.
                Await Task.Run(Sub()
                                   ListaResultados = ObtieneRecibos(Background, Fecha)
                               End Sub)
            Else

                If Not DXSplashScreen.IsActive Then DXSplashScreen.Show(Of SplashScreenJalberen)(WindowStartupLocation.CenterScreen, Nothing, Nothing)
                DXSplashScreen.SetState("Buscando Recibos ...")

                ' Here the query blocks the UI thread while the splash screen is shown.
                ListaResultados = ObtieneRecibos(Background, Fecha)

            End If

            ' The grid and DataContext receive the same list instance.
            gc.ItemsSource = ListaResultados
            DataContext = ListaResultados


        Catch ex As Exception

            ErrorNoControladoAp(Me, ex)

            ' The splash is closed before the error box appears, so the two are not shown
            ' together.
            If DXSplashScreen.IsActive Then DXSplashScreen.Close()

            DXMessageBox.Show(ex.Message, "Error")

        Finally

            ' This runs on every path, including success, error and the missing-date exit.
            ContenedorAplicacion.IsEnabled = True

            If DXSplashScreen.IsActive Then DXSplashScreen.Close()

        End Try

    End Sub

End Class
