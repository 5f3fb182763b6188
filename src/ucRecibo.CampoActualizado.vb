Imports System.Data.Objects
Imports System.Data.Entity
Imports System.Windows.Data

Partial Public Class ucRecibo
    Inherits tsWPF.tsUserControl

#Region " Eventos Modificacion Datos "
#Region " Clases auxiliares "
    Class auxc_actualizacionCampo
        Public gzb As bdGestionSeltefen.recibos
        Public gzc As bdGestionSeltefen.polizassg

    End Class
#End Region

    Private Sub ucRecibo_CampoActualizado(sender As Object, e As DataTransferEventArgs) Handles Me.CampoActualizado
        Dim gzbPropiedadTS As tsWPF.PropiedadesTS = CType(sender.parent.propiedadests, tsWPF.PropiedadesTS)
        If Not gzbPropiedadTS Is Nothing Then
            Dim aux As New auxc_actualizacionCampo
            aux.gzb = Me.DataContext
            Select Case gzbPropiedadTS.NombreCampo.ToLower                ' La referencia siempre sera la tabla de recibos
                Case "idagente"
                    ' The sub-agent depends on the agent, so it is cleared before the amounts are
                    ' recalculated.
                    aux.gzb.idSubagente = Nothing
                    aux.gzb.subagentes = Nothing
                    aux.gzb.RefrescaNombreSubAgente()
                    RecalculaDatosEconomicos(True)
                Case "primaneta", "bonificacionorecargo", "consorcio", "impuesto", "sobrecomision", "recargoexterno", "idtipo" ' Modificacion importe por idtipo afecta a consorcio arbitrario
                    RecalculaDatosEconomicos(True)
                Case "totalcomision"
                    RecalculaDatosEconomicos(False)
                Case "fechaefecto"
                    Dim aux2 As New auxc_actualizacionCampo
                    RecalculaDatosEconomicos(True)
                    aux2.gzc = bd.polizassg.First(Function(x) x.idPoliza = aux.gzb.idPoliza)
                    ' A code not listed here leaves FechaVencimiento unchanged. First throws if
                    ' the policy or its collection-type enumeration is missing.
                    Select Case bd.enumeraciones.First(Function(x) x.idEnumeracion = aux2.gzc.idTipoCobro).Codigo
                        Case "TCO.A"
                            aux.gzb.FechaVencimiento = aux.gzb.FechaEfecto.AddYears(1)
                        Case "TCO.M"
                            ' AddMonths clamps to the month's last day, e.g. 31 January plus one
                            ' month gives 28 February, or 29 in a leap year.
                            aux.gzb.FechaVencimiento = aux.gzb.FechaEfecto.AddMonths(1)
                        Case "TCO.B"
                            aux.gzb.FechaVencimiento = aux.gzb.FechaEfecto.AddMonths(2)
                        Case "TCO.T"
                            aux.gzb.FechaVencimiento = aux.gzb.FechaEfecto.AddMonths(3)
                        Case "TCO.C"
                            aux.gzb.FechaVencimiento = aux.gzb.FechaEfecto.AddMonths(4)
                        Case "TCO.S"
                            aux.gzb.FechaVencimiento = aux.gzb.FechaEfecto.AddMonths(6)
                        Case "TCO.U"
                            ' For this code the due date is the effective date itself.
                            aux.gzb.FechaVencimiento = aux.gzb.FechaEfecto
                    End Select
                Case "fechabaja"
                    ' Clearing the date also clears its cause, so no cause remains without a date.
                    If Not aux.gzb.FechaBaja.HasValue Then aux.gzb.idCausaBaja = Nothing
                Case "fechadevolucionbanco"
                    If Not aux.gzb.FechaDevolucionBanco.HasValue Then aux.gzb.idCausaDevolucion = Nothing
            End Select
        End If

    End Sub
#End Region

    Private Sub btQuitarSubAgente_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs)
        ' The sub-agent is removed only while the save button is enabled.
        If Me.ContenedorAplicacion.btGuardar.IsEnabled = True Then
            ra.idSubagente = Nothing
            ra.subagentes = Nothing
            ra.RefrescaNombreSubAgente()

        End If
    End Sub

End Class
