' Lists amortization detail rows for a date range in a detail grid and a per-account summary grid,
' and can stamp every listed row as applied. EstableceDCPrincipal defaults the date editors to the
' current month and, only when refreshing or in background mode, starts the asynchronous load; the
' search button starts the same load in the foreground. The load fills the class-level rs list,
' and the action handler walks that list, so marking only touches rows from the latest search.
' Every query and the final save go through the one context held in bd.
Imports tsWPF
Imports tsWPF.Utilidades
Imports bdGestionSeltefen
Imports DevExpress.Xpf.Core
Imports System.Linq.Dynamic

Public Class ucResumenAmortizacionesEF
    Inherits tsUserControl

    Private bd As gestionseltefenEntities
    ''' <summary>
    ''' Fields that GeneraExpresionBusqueda matches the free search text against.
    ''' </summary>
    Dim _CamposBusquedaAlfabeticos() As String = {"NumeroCuenta", "Tomador"}

    Public Overrides ReadOnly Property idRegistroAplicacionActual As String
        Get
            Return "Resumen Amortizaciones"
        End Get
    End Property

    Public Overrides ReadOnly Property DescripcionRegistro As String
        Get
            Return "Resumen Amortizaciones"
        End Get
    End Property

    Public Overrides ReadOnly Property NombreTablaBase As String
        Get
            Return "ve_resumenamortizaciones"
        End Get
    End Property

    Public Overrides Sub EstableceDataContextSecundarios(Optional Background As Boolean = False)

    End Sub

    Public Overrides Sub EstableceTitulo()
        docpanel.Caption = "Resumen Amortizaciones"
    End Sub

    Public Overrides Sub Cargado()
        ' Grid columns are generated from the properties of the row type rather than declared one
        ' by one.
        Dim t As Type = GetType(ve_detallesamortizacionrecibos)
        gc.AgregaTodosCampos(t, False, True)
    End Sub

    Public Overrides Function EstableceDCPrincipal(Optional Background As Boolean = False, Optional FuerzaNuevo As Boolean = False, Optional Refrescar As Boolean = False) As Comun.EstadosAplicacion
        Try
            If deFechaInicio.EditValue Is Nothing Then
                ' Missing dates default to the whole current month: in a 30-day month the range
                ' runs from day 1 to day 30, and DaysInMonth gives 29 for a leap February.
                deFechaInicio.EditValue = New Date(Today.Year, Today.Month, 1)
            End If

            If deFechaFin.EditValue Is Nothing Then
                deFechaFin.EditValue = New Date(Today.Year, Today.Month, Date.DaysInMonth(Today.Year, Today.Month))
            End If

            ' Without Background or Refrescar nothing is loaded here and the grids keep their
            ' contents until a search. The call is an Async Sub that is not awaited, so this
            ' method returns before the data arrives.
            If Background Or Refrescar Then
                ObtieneAmortizacionesRecibosAsync(bd, Background)
            End If

            ' The action list is built only once; the null check stops it being rebuilt on later
            ' refreshes.
            If ContenedorAplicacion.cbAcciones.ItemsSource Is Nothing Then
                Dim acciones As New List(Of Accion)
                acciones.Add(New Accion With {.idAccion = 1, .Descripcion = "MARCA AMORITIZCIONES COMO APLICADAS"})
                ContenedorAplicacion.cbAcciones.ItemsSource = acciones
                ContenedorAplicacion.beAcciones.EditValue = acciones.First.idAccion
            End If

        Catch ex As Exception
            FuncionesDinamicas.ErrorNoControladoAp(Me, ex)
            DXMessageBox.Show(ex.Message, "Error")
        End Try

        ' The same state is returned whether or not an exception was shown.
        Return Comun.EstadosAplicacion.ModificandoDatos
    End Function

    Public Overrides Function ObtieneBD() As Object
        ' The context is kept in bd, which is used for the queries, the lookups behind the grid
        ' links and SaveChanges.
        bd = gestionseltefenEntities.NuevoContexto(False, False, True, Nothing, True, Nothing)
        Return bd
    End Function

    Public Overrides Function ObtienePermisos() As tsWPF.Permisos
        ' Rights come from the accounting profile, with deleting and creating switched off
        ' whatever the profile allows.
        Dim p As tsWPF.Permisos = bdGestionSeltefen.Utilidades.ObtienePermisos(bd, "AP.CONTABILIDAD", bdGestionSeltefen.Utilidades.dsc.idUsuario)
        p.Eliminar = False
        p.Nuevos = False

        Return p
    End Function

    ''' <summary>
    ''' Result of the latest search, shared between the loader and the action handler.
    ''' </summary>
    Dim rs As List(Of ve_detallesamortizacionrecibos)

    Public Function ObtieneAmortizacionesRecibos(ByRef DataContext As Object, BackGround As Boolean, FechaInicio As Date, FechaFin As Date, Todos As Boolean, TextoBusqueda As String) As List(Of ve_detallesamortizacionrecibos)
        Dim rs As List(Of ve_detallesamortizacionrecibos) = Nothing
        Dim rsV As IQueryable(Of ve_detallesamortizacionrecibos) = Nothing
        Dim Intentos As Integer = 0

' A failed query is retried by jumping back here. Four attempts are made in all, and after the
' fourth failure the exception is thrown to the caller.
Inicio:
        Try
            ' One-element argument array passed to the string-based Where.
            Dim vars(0) As Object

            Dim ExpresionBusqueda As String

            If TextoBusqueda <> "" Then
                ExpresionBusqueda = GeneraExpresionBusqueda(TextoBusqueda, Nothing, _CamposBusquedaAlfabeticos, Nothing, Nothing, "and")
                ' The search text becomes a string predicate evaluated by System.Linq.Dynamic on
                ' top of the date-range query.
                rsV = bd.Obtiene_ve_detallesamortizacionrecibos(FechaInicio, FechaFin).Where(ExpresionBusqueda, vars)
            Else
                rsV = bd.Obtiene_ve_detallesamortizacionrecibos(FechaInicio, FechaFin)
            End If

            If Not Todos Then
                rsV = rsV.Where(Function(x) x.FechaBaja = Nothing)
            End If

            ' Newest FechaAlta first, ties broken by higher idAmortizacion. ToList runs the query,
            ' so database failures surface here inside the Try.
            rs = rsV.OrderByDescending(Function(x) x.FechaAlta).ThenByDescending(Function(x) x.idAmortizacion).ToList
        Catch ex As Exception
            Intentos += 1
            ' The jump lands before the Try, so the whole query is rebuilt on each attempt; Throw
            ' rethrows the last exception unchanged.
            If Intentos > 3 Then
                Throw
            Else : GoTo Inicio
            End If

        End Try

        Return rs

    End Function

    Private Sub ucResumenAmortizacionesEF_Enlazar(Celda As DevExpress.Xpf.Grid.EditGridCellData, Defecto As Boolean) Handles Me.Enlazar
        Dim columna As String
        ' Lowercasing makes the column match independent of the field name's casing.
        columna = Celda.Column.FieldName.ToLower

        Select Case columna
            Case "idamortizacion"
                ' The id comes from the grid's current item, not from the clicked cell's data.
                Dim idAmortizacion As Integer = CType(gc.CurrentItem, ve_detallesamortizacionrecibos).idAmortizacion
                AbrirAp(New ucAmortizacionRecibos(idAmortizacion), "")
            Case "codigorecibo"
                Dim idRecibo As Integer? = CType(gc.CurrentItem, ve_detallesamortizacionrecibos).idRecibo
                AbrirAp(New ucRecibo(idRecibo, Nothing, Nothing), "")
            Case "ciftomador"
                Dim CIFTomador As String = CType(gc.CurrentItem, ve_detallesamortizacionrecibos).CIFTomador
                If CIFTomador IsNot Nothing AndAlso CIFTomador <> "" Then
                    ' The tomador's CIF is resolved to the first entity with that CIF; with no
                    ' match nothing opens.
                    Dim rs As entidades = bd.entidades.FirstOrDefault(Function(x) x.CIF = CIFTomador)
                    If rs IsNot Nothing Then
                        AbrirAp(New ucEntidad(rs.idEntidad), "")
                    End If
                End If


        End Select
    End Sub

    Private Sub ucResumenAmortizacionesEF_EjecutarAccion(sender As Object, e As DevExpress.Xpf.Bars.ItemClickEventArgs, idAccion As Integer) Handles Me.EjecutarAccion
        Try
            Select Case idAccion
                Case 1

                    ' rs is filled only by ObtieneAmortizacionesRecibosAsync, so a search must
                    ' have run first.
                    If rs Is Nothing OrElse rs.Count = 0 Then
                        DXMessageBox.Show("Busque primero las amortizaciones a marcar como aplicadas")
                    Else

                        If Not DXSplashScreen.IsActive Then
                            DXSplashScreen.Show(Of SplashScreenJalberen)(startupLocation:=Windows.WindowStartupLocation.CenterScreen)
                        End If

                        DXSplashScreen.SetState("Marcando Amortizaciones como aplicadas ...")

                        For Each amo In rs
                            Dim idDetalle As Integer = amo.idDetalle
                            ' First throws when a detail row is missing; the exception reaches the
                            ' Catch before SaveChanges, so nothing is written.
                            Dim det = bd.detallesamortizacionrecibos.First(Function(x) x.idDetalle = idDetalle)

                            ' Rows that already have an application date keep it.
                            If Not det.FechaAplicacion.HasValue Then
                                det.FechaAplicacion = Now
                            End If


                        Next
                        ' All changed rows are committed in one SaveChanges call.
                        bd.SaveChanges()
                    End If
            End Select

            ' The splash is closed on the success path too, since the Catch only runs on errors.
            If DXSplashScreen.IsActive Then
                DXSplashScreen.Close()
            End If
        Catch ex As Exception
            FuncionesDinamicas.ErrorNoControladoAp(Me, ex)
            If DXSplashScreen.IsActive Then
                DXSplashScreen.Close()
            End If
            DXMessageBox.Show(ex.Message, "Error")
        End Try

    End Sub

    Private Sub BtBuscar_Click(sender As Object, e As Windows.RoutedEventArgs)

        ObtieneAmortizacionesRecibosAsync(bd, False)

    End Sub

    Public Async Sub ObtieneAmortizacionesRecibosAsync(bd As gestionseltefenEntities, Background As Boolean)
        Try

            ' rs is emptied before validation, so a failed date check leaves nothing for the mark
            ' action to process.
            rs = New List(Of ve_detallesamortizacionrecibos)

            Dim FechaInicio As Date = Nothing, FechaFin As Date = Nothing

            If deFechaInicio.EditValue IsNot Nothing Then
                FechaInicio = deFechaInicio.EditValue
            Else
                Throw New Exception("La fecha de inicio y de fin son obligatorias")
            End If

            If deFechaFin.EditValue IsNot Nothing Then
                FechaFin = deFechaFin.EditValue
            Else
                Throw New Exception("La fecha de inicio y de fin son obligatorias")
            End If

            Dim Todos As Boolean? = cbIncluirTodos.IsChecked
            Dim TextoBusqueda As String = teBusqueda.Text.Trim

            If Background Then
                ContenedorAplicacion.IsEnabled = False
                ' In background mode the container is disabled and the query runs on a worker
                ' thread; Finally re-enables it.
                Await Task.Run(Sub() rs = ObtieneAmortizacionesRecibos(bd, Background, FechaInicio, FechaFin, Todos, TextoBusqueda))
            Else
                If Not DXSplashScreen.IsActive Then
                    DXSplashScreen.Show(Of SplashScreenJalberen)(startupLocation:=Windows.WindowStartupLocation.CenterScreen)
                End If
                DXSplashScreen.SetState("Buscando Amortizaciones ...")
                ' In foreground mode the query runs on the UI thread while the splash is shown.
                rs = ObtieneAmortizacionesRecibos(bd, Background, FechaInicio, FechaFin, Todos, TextoBusqueda)
            End If

            ' The current exercise is taken as the one with the highest idEjercicio; its accounts
            ' supply the denominations.
            Dim idEjercicioActual As Integer = (From x In bd.ejercicioscontables Order By x.idEjercicio Descending).First.idEjercicio
            Dim cuentas As List(Of cuentas) = (From x In bd.cuentas Where x.idEjercicio = idEjercicioActual).ToList

            ' One summary row per NumeroCuenta: three rows for one account with amounts 10, 20 and
            ' 5 give NumeroRecibos 3 and SumaAmortizado 35. Empresa comes from the group's first
            ' row, and the denomination stays Nothing when the account is not in the current
            ' exercise.
            Dim gruposPorCuenta = rs.GroupBy(Function(x) x.NumeroCuenta).Select(Function(x) New With {.Empresa = x.First.Empresa, .NumeroCuenta = x.First.NumeroCuenta,
                                      .DenominacionCuenta = cuentas.Where(Function(y) y.NumeroCuenta = x.First.NumeroCuenta).Select(Function(y) y.Denominacion).FirstOrDefault,
                                      .NumeroRecibos = x.Count, .SumaAmortizado = x.Sum(Function(y) y.ValorAmortizado)})

            gcResumen.ItemsSource = gruposPorCuenta

            ' Expanding all groups shows every summary row straight away.
            gcResumen.ExpandAllGroups()

            gc.ItemsSource = rs

            ' The control's DataContext is pointed at the same list shown in gc.
            DataContext = rs

        Catch ex As Exception
            If DXSplashScreen.IsActive Then
                DXSplashScreen.Close()
            End If
            DXMessageBox.Show(ex.Message, "Error")
        Finally
            ' Runs in both modes, so the container ends up enabled and the splash closed even
            ' after an error.
            ContenedorAplicacion.IsEnabled = True
            If DXSplashScreen.IsActive Then
                DXSplashScreen.Close()
            End If


        End Try

    End Sub


End Class
