' Reacts to edits in the receipt control's bound fields, using the field name read from the
' sending control's parent to choose which receipt values to reset or recompute. Changes to the
' agent, the amounts or the type trigger an economic recalculation. An effective-date change also
' derives the due date from the policy's collection type, and clearing a cancellation or
' bank-return date clears its cause.
Imports System.Data.Objects
Imports System.Data.Entity
Imports System.Windows.Data

Partial Public Class ucRecibo
    Inherits tsWPF.tsUserControl

#Region " Eventos Modificacion Datos "
#Region " Clases auxiliares "
    ''' <summary>
    ''' Holds the receipt taken from the DataContext and, for date changes, the policy matched by
    ''' the receipt's idPoliza.
    ''' </summary>
    Class auxc_actualizacionCampo
        Public recibo As bdGestionSeltefen.recibos
        Public poliza As bdGestionSeltefen.polizassg

    End Class
#End Region

    Private Sub ucRecibo_CampoActualizado(sender As Object, e As DataTransferEventArgs) Handles Me.CampoActualizado
        ' The sender is late-bound, and nothing happens when the parent's propiedadests is
        ' Nothing.
        Dim propiedadTS As tsWPF.PropiedadesTS = CType(sender.parent.propiedadests, tsWPF.PropiedadesTS)
        If Not propiedadTS Is Nothing Then
            Dim aux As New auxc_actualizacionCampo
            aux.recibo = Me.DataContext
            Select Case propiedadTS.NombreCampo.ToLower                ' La referencia siempre sera la tabla de recibos
                Case "idagente"
                    ' Clearing both the subagent id and its navigation keeps a subagent from the
                    ' previous agent from surviving the change.
                    aux.recibo.idSubagente = Nothing
                    aux.recibo.subagentes = Nothing
                    aux.recibo.RefrescaNombreSubAgente()
                    RecalculaDatosEconomicos(True)
                Case "primaneta", "bonificacionorecargo", "consorcio", "impuesto", "sobrecomision", "recargoexterno", "idtipo" ' Modificacion importe por idtipo afecta a consorcio arbitrario
                    RecalculaDatosEconomicos(True)
                Case "totalcomision"
                    ' Total commission is the only field that calls the recalculation with False.
                    RecalculaDatosEconomicos(False)
                Case "fechaefecto"
                    Dim aux2 As New auxc_actualizacionCampo
                    RecalculaDatosEconomicos(True)
                    ' First throws when no matching policy or enumeration row exists.
                    aux2.poliza = bd.polizassg.First(Function(x) x.idPoliza = aux.recibo.idPoliza)
                    ' For example, an effective date of 15 Jan with TCO.T gives a due date of 15
                    ' Apr, while unlisted codes leave FechaVencimiento unchanged.
                    Select Case bd.enumeraciones.First(Function(x) x.idEnumeracion = aux2.poliza.idTipoCobro).Codigo
                        Case "TCO.A"
                            aux.recibo.FechaVencimiento = aux.recibo.FechaEfecto.AddYears(1)
                        Case "TCO.M"
                            aux.recibo.FechaVencimiento = aux.recibo.FechaEfecto.AddMonths(1)
                        Case "TCO.B"
                            aux.recibo.FechaVencimiento = aux.recibo.FechaEfecto.AddMonths(2)
                        Case "TCO.T"
                            aux.recibo.FechaVencimiento = aux.recibo.FechaEfecto.AddMonths(3)
                        Case "TCO.C"
                            aux.recibo.FechaVencimiento = aux.recibo.FechaEfecto.AddMonths(4)
                        Case "TCO.S"
                            aux.recibo.FechaVencimiento = aux.recibo.FechaEfecto.AddMonths(6)
                        Case "TCO.U"
                            aux.recibo.FechaVencimiento = aux.recibo.FechaEfecto
                    End Select
                Case "fechabaja"
                    ' Removing the date also removes its cause, so neither is left without the
                    ' other.
                    If Not aux.recibo.FechaBaja.HasValue Then aux.recibo.idCausaBaja = Nothing
                Case "fechadevolucionbanco"
                    If Not aux.recibo.FechaDevolucionBanco.HasValue Then aux.recibo.idCausaDevolucion = Nothing
            End Select
        End If

    End Sub
#End Region

    Private Sub btQuitarSubAgente_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs)
        ' Changes are made only while saving is enabled.
        If Me.ContenedorAplicacion.btGuardar.IsEnabled = True Then
            ra.idSubagente = Nothing
            ra.subagentes = Nothing
            ra.RefrescaNombreSubAgente()

        End If
    End Sub

End Class
