' A WPF control that lists policies registered in a chosen date range for which at least one
' calendar year has no receipt. ObtieneBD creates the context kept in bd, and both ObtienePermisos
' and ObtienePolizas query it, so it must run first. Cargado adds every vf_polizasextendidas field
' to the grid gc and sets a default range. ObtienePolizas writes one status per year into the
' numbered LibreAlfabetico_TMP_ properties by reflection, then shows those columns as year
' columns. The Enlazar event opens a ucPolizaSG for the selected row.
Imports System.Windows
Imports bdGestionSeltefen
Imports DevExpress.Xpf.Grid
Imports tsWPF

Public Class ucPolizasSGSinRecibos
    Inherits tsUserControl



    ''' <summary>
    ''' Set only by ObtieneBD.
    ''' </summary>
    Private bd As gestionseltefenEntities
    Public Overrides ReadOnly Property idRegistroAplicacionActual() As String
        Get
            Return "PolizasSGSinRecibos"
        End Get
    End Property

    Public Overrides ReadOnly Property DescripcionRegistro As String
        Get
            Return "PolizasSGSinRecibos"
        End Get
    End Property

    Public Overrides ReadOnly Property NombreTablaBase As String
        Get
            Return "polizassg"
        End Get
    End Property

    Public Overrides Sub EstableceDataContextSecundarios(Optional Background As Boolean = False)

    End Sub

    Public Overrides Sub EstableceTitulo()
        docpanel.Caption = "Pólizas S.G. Sin Recibos"
    End Sub

    Public Overrides Sub Cargado()
        Dim Tipo As Type = GetType(vf_polizasextendidas)
        ' ObtienePolizas later finds the LibreAlfabetico_TMP_ columns added here by name, then
        ' shows, hides and relabels them.
        gc.AgregaTodosCampos(Tipo, False, True)
        ' The default range runs from one month back to today. AddMonths clamps the day, so today
        ' 2024-03-31 starts the range at 2024-02-29.
        teFechaInicio.EditValue = Today.AddMonths(-1)
        teFechaFin.EditValue = Today
    End Sub


    Public Sub New()
        ' Llamada necesaria para el diseñador.
        InitializeComponent()

        ' Agregue cualquier inicialización después de la llamada a InitializeComponent().

    End Sub

    Private Sub ucAgentes_Enlazar(Celda As EditGridCellData, Defecto As Boolean) Handles Me.Enlazar

        ' Only the first selected row is opened. idPoliza is read late-bound from the row object.
        Dim idPoliza As Integer = gc.SelectedItems(0).idPoliza
        Dim vPolizaSG = New ucPolizaSG(idPoliza, Nothing, Nothing)
        AbrirAp(vPolizaSG, "")
    End Sub

    Public Overrides Function EstableceDCPrincipal(Optional Background As Boolean = False, Optional FuerzaNuevo As Boolean = False, Optional Refrescar As Boolean = False) As Comun.EstadosAplicacion

        Try
            ' The action list is always empty, so the combo is cleared and the Count check never
            ' selects an action.
            Dim vAcciones = New List(Of Accion)
            ContenedorAplicacion.cbAcciones.ItemsSource = vAcciones
            If vAcciones.Count > 0 Then
                ContenedorAplicacion.beAcciones.EditValue = vAcciones.First.idAccion
            End If

            ' No data is loaded here. The grid fills only when ObtienePolizas runs.
            Return Comun.EstadosAplicacion.BuscandoRegistros
        Catch ex As Exception

            ErrorNoControladoAp(Me, ex)
            DevExpress.Xpf.Core.DXMessageBox.Show(ex.Message, "Error")
        End Try
    End Function

    Public Overrides Function ObtieneBD() As Object
        bd = gestionseltefenEntities.NuevoContexto(False, False, True, Nothing, True, Nothing)
        Return bd
    End Function

    Public Overrides Function ObtienePermisos() As tsWPF.Permisos
        Dim vPermisos = Utilidades.ObtienePermisos(bd, "AP.SEG-GENERALES", Utilidades.dsc.idUsuario)
        ' Delete and create rights are removed whatever the stored permissions grant.
        vPermisos.Eliminar = False
        vPermisos.Nuevos = False
        Return vPermisos
    End Function

    Private Sub BtBuscar_Click(sender As Object, e As Windows.RoutedEventArgs)
        ObtienePolizas()

    End Sub
    Public Sub ObtienePolizas()

        Try
            Dim fechaInicio, fechaFin As Date
            ' Checks IsActive first, so an already open splash is reused rather than shown twice.
            If DevExpress.Xpf.Core.DXSplashScreen.IsActive = False Then
                DevExpress.Xpf.Core.DXSplashScreen.Show(Of SplashScreenJalberen)(WindowStartupLocation.CenterScreen)
            End If
            DevExpress.Xpf.Core.DXSplashScreen.SetState("Obteniendo Pólizas ...")
            fechaInicio = teFechaInicio.EditValue
            fechaFin = teFechaFin.EditValue

            ' Adding one day makes the end date inclusive for timestamps on that day: an end of
            ' 2024-02-10 becomes the exclusive bound 2024-02-11.
            fechaFin = fechaFin.AddDays(1)
            ' Rows sharing a CiaNumeroPoliza are treated as one policy.
            Dim PolizasEnPlazo As List(Of IGrouping(Of String, vf_polizasextendidas)) = (From x In bd.vf_polizasextendidas Where x.FechaAlta >= fechaInicio And x.FechaAlta < fechaFin).ToList.GroupBy(Function(x) x.CiaNumeroPoliza).ToList

            Dim PolizasPendientes As New List(Of vf_polizasextendidas)
            ' Only receipts effective inside the range are loaded, so part-years at either end
            ' count only the receipts that fall within the range.
            Dim Recibos As List(Of vf_recibosextendidos) = (From x In bd.vf_recibosextendidos Where x.FechaEfecto >= fechaInicio And x.FechaEfecto < fechaFin).ToList
            Dim PrimerAnno As Integer = fechaInicio.Year
            ' Undoes the extra day before taking the year: an end of 2024-12-31 becomes
            ' 2025-01-01, and AddDays(-1) brings it back to 2024.
            Dim UltimoAnno As Integer = fechaFin.AddDays(-1).Year
            Dim arAnnos(UltimoAnno - PrimerAnno) As String

            For Each Poliza In PolizasEnPlazo
                ' The group's last row, in query order, supplies FechaBaja and FechaEfecto and
                ' receives the status values.
                Dim PolizaActual = Poliza.Last
                Dim AltaPoliza As Date? = Poliza.OrderBy(Function(x) x.FechaAlta).First.FechaAlta
                ' Every record passed the FechaAlta >= fechaInicio filter, so Value is never Nothing here.
                Dim annoAlta = AltaPoliza.Value.Year
                Dim BajaPoliza As Date? = PolizaActual.FechaBaja
                Dim PendientePoliza As Boolean = False
                ' Each year maps to column number idAño - PrimerAnno + 1. For a range of 2022–2024
                ' the columns are TMP_1, TMP_2 and TMP_3.
                For idAño = PrimerAnno To UltimoAnno

                    ' Years before the earliest registration year get no receipt check.
                    If idAño < annoAlta Then
                        PolizaActual.GetType.GetProperty("LibreAlfabetico_TMP_" & (idAño - PrimerAnno + 1).ToString).SetValue(PolizaActual, "ANTERIOR A ALTA")
                    ElseIf Not BajaPoliza.HasValue OrElse BajaPoliza.Value.Year > idAño Then
                        Dim RecibosActuales As List(Of vf_recibosextendidos) = (From x In Recibos Where x.CiaNumeroPoliza = PolizaActual.CiaNumeroPoliza And x.FechaEfecto.Year = idAño).ToList
                        ' No receipt marks the policy pending, one shows that receipt's number,
                        ' and several show VARIOS.
                        Select Case RecibosActuales.Count
                            Case 0
                                PendientePoliza = True
                                PolizaActual.GetType.GetProperty("LibreAlfabetico_TMP_" & (idAño - PrimerAnno + 1).ToString).SetValue(PolizaActual, "SIN RECIBOS")

                            Case 1
                                PolizaActual.GetType.GetProperty("LibreAlfabetico_TMP_" & (idAño - PrimerAnno + 1).ToString).SetValue(PolizaActual, RecibosActuales.First.NumeroRecibo)
                            Case Else
                                PolizaActual.GetType.GetProperty("LibreAlfabetico_TMP_" & (idAño - PrimerAnno + 1).ToString).SetValue(PolizaActual, "VARIOS")
                        End Select
                    Else
                        ' From here on the cancellation year is at or before idAño. A strictly
                        ' earlier year needs no receipt.
                        If PolizaActual.FechaBaja.Value.Year < idAño Then
                            PolizaActual.GetType.GetProperty("LibreAlfabetico_TMP_" & (idAño - PrimerAnno + 1).ToString).SetValue(PolizaActual, "POSTERIOR A BAJA")
                        Else
                            Dim RecibosActuales As List(Of vf_recibosextendidos) =
                                (From x In Recibos Where x.CiaNumeroPoliza = PolizaActual.CiaNumeroPoliza And x.FechaEfecto.Year = idAño).ToList
                            Select Case RecibosActuales.Count
                                Case 0
                                    Dim FechaAComparar As Date
                                    ' In the cancellation year, the policy's effect month and day
                                    ' are moved into idAño. 29 February becomes the 28th so that
                                    ' New Date does not throw in non-leap years.
                                    If PolizaActual.FechaEfecto.Month = 2 And PolizaActual.FechaEfecto.Day = 29 Then
                                        FechaAComparar = New Date(idAño, PolizaActual.FechaEfecto.Month, 28)
                                    Else
                                        FechaAComparar = New Date(idAño, PolizaActual.FechaEfecto.Month, PolizaActual.FechaEfecto.Day)

                                    End If
                                    ' A receipt is due only if the anniversary falls before the
                                    ' cancellation. For example, an anniversary of 2023-03-01
                                    ' against a cancellation of 2023-06-15 gives SIN RECIBOS,
                                    ' while against 2023-02-10 it gives POSTERIOR A BAJA.
                                    If FechaAComparar < PolizaActual.FechaBaja Then
                                        PendientePoliza = True
                                        PolizaActual.GetType.GetProperty("LibreAlfabetico_TMP_" & (idAño - PrimerAnno + 1).ToString).SetValue(PolizaActual, "SIN RECIBOS")
                                    Else
                                        PolizaActual.GetType.GetProperty("LibreAlfabetico_TMP_" & (idAño - PrimerAnno + 1).ToString).SetValue(PolizaActual, "POSTERIOR A BAJA")
                                    End If


                                Case 1
                                    PolizaActual.GetType.GetProperty("LibreAlfabetico_TMP_" & (idAño - PrimerAnno + 1).ToString).SetValue(PolizaActual, RecibosActuales.First.NumeroRecibo)
                                Case Else
                                    PolizaActual.GetType.GetProperty("LibreAlfabetico_TMP_" & (idAño - PrimerAnno + 1).ToString).SetValue(PolizaActual, "VARIOS")
                            End Select

                        End If
                    End If
                Next

                ' The policy is listed if any single year ended as SIN RECIBOS.
                If PendientePoliza Then
                    PolizasPendientes.Add(PolizaActual)
                End If
            Next
            ' Columns are relabelled only when there is something to show. Otherwise the message
            ' appears and the grid is emptied.
            If Not PolizasPendientes.Any Then
                DevExpress.Xpf.Core.DXMessageBox.Show("No existen Recibos pendientes entre las fechas utilizadas")
            Else
                For idAño = PrimerAnno To UltimoAnno
                    gc.Columns("LibreAlfabetico_TMP_" & (idAño - PrimerAnno + 1).ToString).Visible = True
                    gc.Columns("LibreAlfabetico_TMP_" & (idAño - PrimerAnno + 1).ToString).Header = "Año " & idAño.ToString
                Next
                ' Hides the remaining numbered columns up to 20, so no column left over from a
                ' wider earlier search stays visible.
                For Columna = UltimoAnno - PrimerAnno + 2 To 20
                    gc.Columns("LibreAlfabetico_TMP_" & Columna.ToString).Visible = False
                Next
            End If
            gc.ItemsSource = PolizasPendientes
        Catch ex As Exception
            ' The splash is closed before the error box so it does not cover it.
            DevExpress.Xpf.Core.DXSplashScreen.Close()
            ErrorNoControladoAp(Me, ex)
            DevExpress.Xpf.Core.DXMessageBox.Show(ex.Message & vbCrLf & ex.StackTrace, "Error")
        Finally
            ' Checked with IsActive because the catch block may already have closed the splash.
            If (DevExpress.Xpf.Core.DXSplashScreen.IsActive) Then DevExpress.Xpf.Core.DXSplashScreen.Close()


        End Try
    End Sub

    Private Sub ucPolizasSGSinRecibos_EjecutarAccion(sender As Object, e As DevExpress.Xpf.Bars.ItemClickEventArgs, idAccion As Integer) Handles Me.EjecutarAccion

    End Sub
End Class
