' Edits one receipt amortization plan: the record and its monthly detail rows are loaded from an
' entity context and bound to the form. Choosing a start date spreads the receipt total over
' twelve rows, and editing or deleting rows recomputes running totals and the end date. Before
' saving, the last row must leave a residual of exactly zero. ObtieneBD has to run first, since
' every other method reads the context it creates, and EstableceDCPrincipal must set the record
' before the title, field handlers or save checks touch it.
Imports DevExpress.Mvvm
Imports DevExpress.Xpf.Grid
Imports tsWPF
Public Class ucAmortizacionRecibos
    Inherits tsUserControl
    ''' <summary>
    ''' Entity context shared by all methods; it stays Nothing until ObtieneBD assigns it.
    ''' </summary>
    Dim bd As bdGestionSeltefen.gestionseltefenEntities
    ''' <summary>
    ''' Key of the record to show, Nothing for a new plan; after a save it takes the stored key so a
    ''' reload fetches that record.
    ''' </summary>
    Friend _idAmortizacionRecibos
    Friend idLog As Integer?
    ''' <summary>
    ''' Plan currently bound as DataContext; the handlers below change it in place.
    ''' </summary>
    Dim ra As bdGestionSeltefen.amortizacionrecibos = Nothing
    Public Sub New(Optional idAmortizacionRecibos As Integer? = Nothing)
        InitializeComponent()
        _idAmortizacionRecibos = idAmortizacionRecibos
    End Sub

    Public Overrides ReadOnly Property idRegistroAplicacionActual As String
        Get
            ' New records report a fixed key, while saved ones embed the id read from DataContext.
            If Estado = Comun.EstadosAplicacion.Nuevo Then
                Return "AmortizacionRecibos.Nuevo"
            Else
                Return $"AmortizacionRecibos.{CType(DataContext, bdGestionSeltefen.amortizacionrecibos).idAmortizacion}"
            End If
        End Get
    End Property
    Public Overrides ReadOnly Property DescripcionRegistro As String
        Get
            Return "AmortizacionRecibos"
        End Get
    End Property
    Public Overrides ReadOnly Property NombreTablaBase As String
        Get
            Return "amortizacionrecibos"
        End Get
    End Property
    Public Overrides Sub EstableceDataContextSecundarios(Optional Background As Boolean = False)
        ' Both combos list enumerations filtered by their group code.
        cbCausaBaja.ItemsSource = bd.enumeraciones.Where(Function(x) x.gruposenumeraciones.Grupo = "CABA").ToList
        cbMotivoBaja.ItemsSource = bd.enumeraciones.Where(Function(x) x.gruposenumeraciones.Grupo = "CABAAMO").ToList
    End Sub
    Public Overrides Sub EstableceTitulo()
        ' Reads ra, so EstableceDCPrincipal must have run before this.
        docpanel.Caption = "Amortizacion Recibo Nº " & ra.idAmortizacion
    End Sub
    Public Overrides Sub Cargado()

    End Sub
    Public Overrides Function EstableceDCPrincipal(Optional Background As Boolean = False, Optional FuerzaNuevo As Boolean = False, Optional Refrescar As Boolean = False) As Comun.EstadosAplicacion
        Try
            ra = Nothing
            Dim nuevo As Boolean = True
            ' FuerzaNuevo wins over a stored key and always yields a blank plan.
            If FuerzaNuevo OrElse _idAmortizacionRecibos Is Nothing Then
                ra = New bdGestionSeltefen.amortizacionrecibos
                ' The creation date is taken through the database context rather than from the
                ' local clock.
                ra.FechaAlta = bdGestionSeltefen.Utilidades.AhoraMysql(bd)
                DataContext = ra
                nuevo = True
            Else
                If idLog IsNot Nothing Then
                    Try
                    Catch ex As Exception
                        Throw New Exception("No ha sido posible mostrar el registro del cambio.")
                    End Try
                Else
                    Dim id As Integer = CType(_idAmortizacionRecibos, Integer)
                    ' First throws when no plan has this id, and the catch below rethrows it.
                    ra = bd.amortizacionrecibos.First(Function(x) x.idAmortizacion = id)
                End If
                nuevo = False
            End If
            ' The grid lists months newest first; the calculations sort ascending on their own.
            gcDetalles.ItemsSource = ra.detallesamortizacionrecibos.OrderByDescending(Function(x) x.Mes)
            DataContext = ra
            If nuevo Then Return Comun.EstadosAplicacion.Nuevo Else Return Comun.EstadosAplicacion.Modificado
        Catch ex As Exception
            ' Rewraps with the same message, keeping the original as the inner exception.
            Throw New Exception(ex.Message, ex)
        End Try
    End Function

    Public Overrides Function ObtieneBD() As Object
        bd = bdGestionSeltefen.gestionseltefenEntities.NuevoContexto(False, False, True, Nothing, True, Nothing)
        Return bd
    End Function

    Public Overrides Function ObtienePermisos() As Permisos
        Dim p As tsWPF.Permisos
        p = bdGestionSeltefen.Utilidades.ObtienePermisos(bd, "AP.CONTABILIDAD", bdGestionSeltefen.Utilidades.dsc.idUsuario)

        ' Whatever the accounting permission allows, plans can't be deleted or created from this
        ' control.
        p.Eliminar = False
        p.Nuevos = False
        Return p
    End Function
    Private Sub ucAmortizacionRecibos_DespuesGuardar(sender As Object, e As DevExpress.Xpf.Bars.ItemClickEventArgs, OpcionGuardado As Integer) Handles Me.DespuesGuardar
        Dim ra As bdGestionSeltefen.amortizacionrecibos = DataContext
        ' Keeps the key so a later refresh loads the saved row instead of starting a new one.
        _idAmortizacionRecibos = ra.idAmortizacion
    End Sub

    Private Sub ucAmortizacionRecibos_CampoActualizado(sender As Object, e As System.Windows.Data.DataTransferEventArgs) Handles Me.CampoActualizado
        ' Late-bound lookup of the edited control's field metadata; editors without it are
        ' ignored.
        Dim p As PropiedadesTS = sender.parent.propiedadests
        If p Is Nothing Then Exit Sub
        Select Case p.NombreCampo.ToLower
            Case "idrecibo"
                ' The receipt whose total the plan spreads.
                ra.recibos = bd.recibos.FirstOrDefault(Function(x) x.idRecibo = ra.idRecibo)
            Case "fechainicioamortizacion"
                Dim mes As Integer = 0
                Dim valoramortizado As Double = 0
                ' Rows are renumbered in ascending Mes order. With fewer than twelve rows, no row
                ' takes the remainder, so the last residual stays non-zero and AntesGuardar
                ' refuses the save. A missing TotalRecibo throws here. A new plan gets its twelve months.
                If ra.detallesamortizacionrecibos.Count = 0 Then
                    For i = 1 To 12
                        ra.detallesamortizacionrecibos.Add(New bdGestionSeltefen.detallesamortizacionrecibos)
                    Next
                End If
                For Each d In ra.detallesamortizacionrecibos.OrderBy(Function(x) x.Mes).ToList
                    ' Mes packs year and month as year*100+month, so month 12 of year Y is
                    ' followed by (Y+1)*100+1.
                    d.Mes = ra.FechaInicioAmortizacion.AddMonths(mes).Year * 100 + ra.FechaInicioAmortizacion.AddMonths(mes).Month

                    ' Example with a total of 100: each of the first eleven rows gets 8.33,
                    ' accumulated is 100/12*(mes+1) rounded, e.g. 91.67 on the eleventh, and
                    ' residual is the total minus that; the twelfth takes 100 minus the 91.63
                    ' summed so far, i.e. 8.37, with accumulated 100 and residual 0, so rounding
                    ' lands on the last month.
                    If mes < 11 Then
                        d.ValorAmortizado = Math.Round((ra.recibos.TotalRecibo.Value / 12), 2, MidpointRounding.AwayFromZero)
                        d.ValorAcumulado = Math.Round((ra.recibos.TotalRecibo.Value / 12) * (mes + 1), 2, MidpointRounding.AwayFromZero)
                        d.ValorResidual = Math.Round(ra.recibos.TotalRecibo.Value - d.ValorAcumulado, 2, MidpointRounding.AwayFromZero)
                    Else
                        d.ValorAmortizado = Math.Round((ra.recibos.TotalRecibo.Value - valoramortizado), 2, MidpointRounding.AwayFromZero)
                        d.ValorAcumulado = ra.recibos.TotalRecibo.Value
                        d.ValorResidual = 0
                    End If
                    mes += 1
                    valoramortizado += d.ValorAmortizado
                Next
                ' The end date is the first day of the start month plus twelve months.
                ra.FechaFinAmortizacion = New DateTime(ra.FechaInicioAmortizacion.Year, ra.FechaInicioAmortizacion.Month, 1).AddMonths(12)
                gcDetalles.RefreshData()
        End Select
    End Sub

    ''' <summary>
    ''' Keeps each row's entered amount and rebuilds, in ascending Mes order, the running
    ''' accumulated value and the residual against the receipt total. The end date becomes the first
    ''' day of the month after the last row; with no rows it is left as it was.
    ''' </summary>
    Private Sub RecalculaAmortizaciones()
        Dim e As Integer = 0
        Dim valoramortizado As Double = 0
        For Each d In ra.detallesamortizacionrecibos.OrderBy(Function(x) x.Mes).ToList
            valoramortizado += d.ValorAmortizado
            d.ValorAcumulado = Math.Round(valoramortizado, 2, MidpointRounding.AwayFromZero)
            d.ValorResidual = Math.Round(ra.recibos.TotalRecibo.Value - d.ValorAcumulado, 2, MidpointRounding.AwayFromZero)
            ' Decodes Mes back into year (Mes\100) and month (Mes Mod 100); the last pass of the
            ' loop sets the final value.
            ra.FechaFinAmortizacion = New DateTime(d.Mes \ 100, d.Mes Mod 100, 1).AddMonths(1)
        Next
        gcDetalles.RefreshData()
    End Sub
    Private Sub tvDetalles_RowUpdated(sender As Object, e As RowEventArgs) Handles tvDetalles.RowUpdated
        RecalculaAmortizaciones()
    End Sub

    Private Sub gcDetalles_DespuesEliminar(gc As tsGridControl) Handles gcDetalles.DespuesEliminar
        RecalculaAmortizaciones()
    End Sub

    Private Sub ucAmortizacionRecibos_AntesGuardar(sender As Object, e As DevExpress.Xpf.Bars.ItemClickEventArgs, ByRef Cancelar As Boolean, ByRef MensajesError As Hashtable, EliminacionManual As Integer) Handles Me.AntesGuardar

        ' The highest Mes is the final installment; having no rows at all fails the first check
        ' instead.
        Dim e1 As bdGestionSeltefen.detallesamortizacionrecibos = ra.detallesamortizacionrecibos.OrderByDescending(Function(x) x.Mes).FirstOrDefault
        Dim msge As New Hashtable
        If e1 Is Nothing Then
            msge.Add($"ALMACENAR-DETALLE_OBLIGATORIO", "Es Obligatorio desglosar el recibo.")
        Else
            ' Exact comparison: any leftover cent blocks the save.
            If e1.ValorResidual <> 0 Then
                msge.Add($"ALMACENAR-VALOR_RESIDUAL_INCORRECTO", "El valor residual del último plazo debe ser 0.")
            End If
        End If
        ' Either message, or both, is returned together, and only then is the save cancelled.
        If msge.Count > 0 Then
            MensajesError = msge
            Cancelar = True
        End If

    End Sub

    Private Sub tvDetalles_CellValueChanged(sender As Object, e As CellValueChangedEventArgs) Handles tvDetalles.CellValueChanged
        ' Commits each cell change at once, pushing the value to the row so RowUpdated can
        ' recompute the totals without waiting for the user to leave the row.
        tvDetalles.CommitEditing()
    End Sub
End Class
