' Dialog that collects a branch (ramo), a document type and an optional company and returns them
' through public fields. It sets DialogResult True only after a valid Accept. Its lists come from
' one context that is created with the window and disposed on Closed.
Imports DevExpress.Xpf.Core
Imports System.Windows
Imports System.Windows.Controls
Imports DevExpress.Xpf.Editors
Imports bdGestionSeltefen

Public Class dxwDocPenSubir
    Public idRamo As Integer
    Public idTipoDoc As Integer
    ''' <summary>
    ''' Stays Nothing unless a company is chosen. idRamo and idTipoDoc are only filled in after a
    ''' True dialog result.
    ''' </summary>
    Public idCia As Nullable(Of Integer)

    Dim bd As gestionseltefenEntities = gestionseltefenEntities.NuevoContexto

    Private Sub dxwDocPenSubir_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        ' Document types are enumerations of group DOCRAM; the combo's value is their id, the
        ' type documentosasolicitar.idTipo names.
        cbTipDoc.ItemsSource = (From x In bd.enumeraciones Where x.gruposenumeraciones.Grupo = "DOCRAM" Order By x.Descripcion)
        ' The ramos are loaded with ToList before sorting, so the ordering by CodigoYDescripcion
        ' runs in memory rather than in the database query.
        cbRamo.ItemsSource = (From x In bd.ramos.ToList Order By x.CodigoYDescripcion).ToList
        ' Only companies without a FechaBaja can be chosen.
        cbCompañía.ItemsSource = (From x In bd.companias Where x.FechaBaja.HasValue = False Order By x.CodigoNombre).ToList
        cbRamo.Focus()
    End Sub

    Private Sub dxwDocPenSubir_Closed(sender As Object, e As EventArgs) Handles Me.Closed
        bd.Dispose()
    End Sub

    Private Sub btCancelar_Click(sender As Object, e As Windows.RoutedEventArgs)
        Me.Close()
    End Sub


    Private Sub btAceptar_Click(sender As Object, e As Windows.RoutedEventArgs)
        Try
            If cbRamo.EditValue IsNot Nothing And cbTipDoc.EditValue IsNot Nothing Then
                idRamo = cbRamo.EditValue
                idTipoDoc = cbTipDoc.EditValue
                ' The company is optional. If none is chosen, idCia keeps any value the caller set
                ' beforehand.
                If cbCompañía.EditValue IsNot Nothing Then idCia = cbCompañía.EditValue
                ' Cancel only closes the window, so ShowDialog returns False there and the caller
                ' knows not to read the fields.
                Me.DialogResult = True
                Me.Close()
            Else
                DevExpress.Xpf.Core.DXMessageBox.Show("Son Obligatorios el Ramo y el Tipo de Documento", "Atención")
            End If
        Catch ex As Exception
            bdGestionSeltefen.Utilidades.GeneraRegistroCorreoExcepcion(ex, "dxwDocPenSubir.btAceptar_Click")
            DXMessageBox.Show(ex.Message, "Error")
        End Try
    End Sub


End Class
