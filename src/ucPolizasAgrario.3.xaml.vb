Partial Public Class ucPolizasAgrario
    Inherits tsWPF.tsUserControl

    ' Actions 4 and 5 (CASER policy and commission files). Nothing in this program or its data layer gives the
    ' layout of those files, so both refuse instead of reading them on a guess.
    Private Sub IncorporaPolizaAgrarios(bd As bdGestionSeltefen.gestionseltefenEntities)
        DevExpress.Xpf.Core.DXMessageBox.Show("La incorporación del fichero de pólizas de CASER no está disponible: no se conoce el formato del fichero.", "Atención")
    End Sub

    Private Sub IncorporaComisionAgrarios(bd As bdGestionSeltefen.gestionseltefenEntities)
        DevExpress.Xpf.Core.DXMessageBox.Show("La incorporación del fichero de comisiones de CASER no está disponible: no se conoce el formato del fichero.", "Atención")
    End Sub
End Class
