Imports System.Windows
Imports tsWPF.Comun
Imports DevExpress.Xpf.Spreadsheet
Imports bd = bdGestionSeltefen
Imports bdGestionSeltefen
Partial Public Class ucPolizaSG
    Inherits tsWPF.tsUserControl

#Region "Métodos observadores de eventos"
    ''' <summary>
    ''' Handles Me.EstadoCambiado subscribes this control to its own event, so every raise of
    ''' EstadoCambiado on this instance is forwarded to apCL_EstadoCambiado. Both states are passed
    ''' through unchanged and in the same order, previous state first.
    ''' </summary>
    Private Sub ucPolizaSG_EstadoCambiado(estadoAnterior As EstadosAplicacion, estadoNuevo As EstadosAplicacion) Handles Me.EstadoCambiado
        apCL_EstadoCambiado(estadoAnterior, estadoNuevo)
    End Sub

    Private Sub ucPolizaSG_DespuesGuardar(sender As Object, e As DevExpress.Xpf.Bars.ItemClickEventArgs, OpcionGuardado As Integer) Handles Me.DespuesGuardar
        ' The next save in this tab runs AntesGuardar's updates (the policyholder written back) again.
        GuardadoIniciado = False
        ' A supplement just created (no _idPoliza yet) supersedes the one it replaces.
        If Not _idPoliza.HasValue AndAlso _idLog Is Nothing Then
            ra.MarcaSuplementoAnteriorSustituido(bd)
            bd.SaveChanges()
        End If
        ' Keeps the saved id so the refresh reloads this policy, a new one included.
        _idPoliza = ra.idPoliza
        RefrescaUC(False, False)
    End Sub
#End Region

End Class
