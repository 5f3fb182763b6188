' Removes one ramo by moving its data to another ramo chosen by the user. Two combos hold the old
' and new ramo, and the second is refiltered so it never offers the ramo picked in the first.
' Accepting lists the companies whose commissions reference the old ramo and asks for
' confirmation. It then calls ramos.EliminarRamo on the window's own context, which is created in
' the constructor and disposed when the window closes.
Imports System.Windows
Imports DevExpress.Xpf.Core
Imports DevExpress.Xpf.Editors
Imports bdGestionSeltefen

Public Class dxwEliminarRamo

    Private bd As gestionseltefenEntities
    ''' <summary>
    ''' Kept separate from listadoRamosNuevo so the second combo can be refiltered without changing
    ''' the first combo's source.
    ''' </summary>
    Dim listadoRamosAnt As New List(Of ramos)
    Dim listadoRamosNuevo As New List(Of ramos)

    Private Sub dxwEliminarRamo_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded

        listadoRamosAnt = (From x In bd.ramos Order By x.Descripcion).ToList
        ' A new list holding the same entity instances, giving the second combo its own unfiltered
        ' base.
        listadoRamosNuevo = (From x In listadoRamosAnt).ToList

        cbRamoAnt.ItemsSource = listadoRamosAnt
        cbRamoNue.ItemsSource = listadoRamosNuevo
        cbRamoAnt.Focus()

    End Sub

    Public Sub New()

        ' The context lives for the whole window and is disposed in the Closed handler, so no
        ' query may run after closing.
        bd = gestionseltefenEntities.NuevoContexto(False, False, True, Nothing, True, Nothing)

        InitializeComponent()

    End Sub

    Private Sub dxwEliminarRamo_Closed(sender As Object, e As EventArgs) Handles Me.Closed
        bd.Dispose()
    End Sub

    Private Sub btCancelar_Click(sender As Object, e As RoutedEventArgs)

        Me.Close()

    End Sub

    Private Sub btAceptar_Click(sender As Object, e As RoutedEventArgs)

        Try

            ' If either combo is empty, the click does nothing and gives no message.
            If Not cbRamoAnt.EditValue Is Nothing And Not cbRamoNue.EditValue Is Nothing Then


                ' EditValue holds the ramo id, the same value the filter in
                ' cbRamoAnt_EditValueChanged compares against.
                Dim ramoAntiguo As Integer = CInt(cbRamoAnt.EditValue)
                Dim ramoNuevo As Integer = CInt(cbRamoNue.EditValue)

                ' Distinct lists each company once even when it has several commission rows for
                ' the ramo. With no rows, the message shows only its heading.
                Dim listadoCompaniasAsignadaRamoEliminado = (From x In bd.comisionescompanias Where x.idRamo <> Nothing And x.idRamo = ramoAntiguo Select x.companias.Nombre).Distinct().ToList

                Dim mensaje As String
                mensaje = ""
                For Each c As String In listadoCompaniasAsignadaRamoEliminado
                    mensaje += "- "
                    mensaje += c
                    mensaje += vbCrLf
                Next
                mensaje = "Se eliminarán las comisiones de compañías asociadas a ese ramo:" & vbCrLf & vbCrLf & mensaje
                Dim dr As MessageBoxResult = DXMessageBox.Show(mensaje, "Confirmación", MessageBoxButton.YesNo, MessageBoxImage.Warning)

                ' Any answer other than Yes leaves the window open and changes nothing.
                If dr = MessageBoxResult.Yes Then
                    EliminarRamos(ramoAntiguo, ramoNuevo)

                End If

            End If

        Catch ex As Exception

            ' Both messages appear for any exception raised in this handler, including query
            ' failures.
            DXMessageBox.Show("Son Obligatorios el Ramo Anterior y el Nuevo", "Atención")
            DXMessageBox.Show(ex.Message, "Error")

        End Try


    End Sub

    Private Sub EliminarRamos(ramoAnt As Integer, ramoNuevo As Integer)

        Try

            ' Returns True or False for the whole move-and-delete, and that value becomes the
            ' dialog result below.
            Dim eliminadoRamo = ramos.EliminarRamo(bd, ramoAnt, ramoNuevo)

            If eliminadoRamo Then

                DXMessageBox.Show("Se ha cambiado con éxito el ramo y eliminado el ramo anterior.", "Atención")

            Else

                DXMessageBox.Show("Ha ocurrido un error.", "Atención")

            End If

            ' Closes after a True or False result alike, telling the list whether the branch went (it then reloads); an
            ' exception instead is logged and leaves the window open.
            Me.DialogResult = eliminadoRamo

        Catch ex As Exception

            Utilidades.GeneraRegistroCorreoExcepcion(ex, "dxwEliminarRamo.btAceptar_Click", False, Nothing)
            DXMessageBox.Show(ex.Message, "Error")

        End Try

    End Sub

    ''' <summary>
    ''' Example: choosing id 5 in the first combo rebuilds the second from the full list minus "5".
    ''' The list is rebuilt on every change, so an earlier exclusion comes back when the first
    ''' choice changes.
    ''' </summary>
    Private Sub cbRamoAnt_EditValueChanged(sender As Object, e As EditValueChangedEventArgs)

        'Filtramos el segundo combo del ramo del primer combo
        cbRamoNue.ItemsSource = (From x In listadoRamosNuevo Where x.idRamo.ToString <> cbRamoAnt.EditValue).ToList

    End Sub
End Class
