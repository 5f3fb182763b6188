' Lets the user pick a previous agent and a new agent, then passes both selections to
' agentes.CambiaCarteraAgente, whose result decides which success message appears. One database
' context is created with the window, feeds both combos on Loaded and is disposed on Closed.
Imports DevExpress.Xpf.Core
Imports bdGestionSeltefen

Public Class dxwCambioAgenteRecPol

    Dim bd As gestionseltefenEntities = gestionseltefenEntities.NuevoContexto
    Private Sub dxwCambioAgenteRecPol_Loaded(sender As Object, e As Windows.RoutedEventArgs) Handles Me.Loaded
        cbAgeAnt.ItemsSource = (From x In bd.agentes Order By x.Nombre)
        ' The new agent must have no FechaBaja, but the previous agent list includes every agent,
        ' even those already removed.
        cbAgeNue.ItemsSource = (From X In bd.agentes Where X.FechaBaja.HasValue = False Order By x.Nombre)
        cbAgeAnt.Focus()
    End Sub

    Private Sub dxwCambioAgenteRecPol_Closed(sender As Object, e As EventArgs) Handles Me.Closed
        ' Closed fires on every way out, including Cancel and a successful Accept, so the context
        ' opened with the window is always released here.
        bd.Dispose()
    End Sub

    Private Sub btCancelar_Click(sender As Object, e As Windows.RoutedEventArgs)
        Me.Close()
    End Sub


    Private Sub btAceptar_Click(sender As Object, e As Windows.RoutedEventArgs)
        Try
            If cbAgeAnt.EditValue IsNot Nothing And cbAgeNue.EditValue IsNot Nothing Then
                Dim cbAge1 As Object = cbAgeAnt.EditValue
                Dim cbAge2 As Object = cbAgeNue.EditValue


                ' A True result means the previous agent was also given a leave date. Either
                ' result counts as success and closes the window, while an exception is logged and
                ' shown and leaves the window open.
                If bdGestionSeltefen.agentes.CambiaCarteraAgente(cbAge1, cbAge2) Then
                    DXMessageBox.Show("Se ha cambiado con éxito los recibos y polizas. También se le ha puesto fecha de baja al agente anterior", "Atención")
                Else
                    DXMessageBox.Show("Se ha cambiado con éxito los recibos y polizas.", "Atención")
                End If

                Me.Close()
            Else
                DevExpress.Xpf.Core.DXMessageBox.Show("Son Obligatorios el Agente Anterior y el Nuevo", "Atención")
            End If
        Catch ex As Exception
            bdGestionSeltefen.Utilidades.GeneraRegistroCorreoExcepcion(ex, "dxwAgregarNuevoCodigoPostal.btAceptar_Click")
            DXMessageBox.Show(ex.Message, "Error")
        End Try
    End Sub


End Class
