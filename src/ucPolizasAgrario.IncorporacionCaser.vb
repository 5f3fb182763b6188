Partial Public Class ucPolizasAgrario
    Inherits tsWPF.tsUserControl

    ' Actions 4 and 5: the CASER policy and commission files the user picks, read in the layout of
    ' bdGestionSeltefen.RegistrosFicheros (it stands in for CASER's own) and written into bd, which they save.
    Private Sub IncorporaPolizaAgrarios(bd As bdGestionSeltefen.gestionseltefenEntities)
        Dim op As New Microsoft.Win32.OpenFileDialog
        If op.ShowDialog <> True Then Exit Sub
        Dim errores = bdGestionSeltefen.polizasagrario.IncorporaPolizasCaser(bd, IO.File.ReadAllText(op.FileName))
        Informa("pólizas", errores)
    End Sub

    Private Sub IncorporaComisionAgrarios(bd As bdGestionSeltefen.gestionseltefenEntities)
        Dim op As New Microsoft.Win32.OpenFileDialog
        If op.ShowDialog <> True Then Exit Sub
        Dim errores = bdGestionSeltefen.polizasagrario.IncorporaComisionesCaser(bd, IO.Path.GetFileName(op.FileName), IO.File.ReadAllText(op.FileName))
        Informa("comisiones", errores)
    End Sub

    Private Sub Informa(que As String, errores As List(Of String))
        DevExpress.Xpf.Core.DXMessageBox.Show($"Fichero de {que} incorporado." & If(errores.Count = 0, "", $" Registros no incorporados ({errores.Count}):" & vbNewLine & String.Join(vbNewLine, errores)), "Incorporación")
        ObtienePolizasAgrarioAsync(bd, False)
    End Sub
End Class
