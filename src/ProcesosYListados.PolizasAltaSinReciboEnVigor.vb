' Builds an Excel list of accepted, numbered, uncancelled policies that have no receipt still in
' force, then opens it. A splash screen stays up while the query runs. On any error the splash is
' closed, the error is logged and its message is shown.
Imports bdGestionSeltefen

Partial Public Class ProcesosYListados


    Public Shared Sub GeneraExcelPolizasAltaSinReciboEnVigor()
        Try
            Dim fechaLimite As Date

            DevExpress.Xpf.Core.DXSplashScreen.Show(Of tsWPF.SplashScreenJalberen)(System.Windows.WindowStartupLocation.CenterScreen)
            DevExpress.Xpf.Core.DXSplashScreen.SetState("Generando Listado ...")

            Using db As gestionseltefenEntities = gestionseltefenEntities.NuevoContextoCN

            Dim ficheroPDF As String = tsl5.Utilidades.ObtieneFicheroNoExistente(Comun.RutaTemporal, "PolizasSinReciboEnVigor-" & Now.ToString("yyyy-MM-dd"), "xlsx")

            ' A receipt counts as in force only if it is uncancelled and falls due today or later,
            ' so one due yesterday leaves its policy listed.
            fechaLimite = Today

            ' The join keeps only policies that have a row in vf_polizasextendidas, which supplies
            ' the displayed columns.
            Dim query = (From x In db.polizassg
                         Where x.FechaAceptacionPresupuesto.HasValue And x.NumeroPoliza IsNot Nothing And
                         x.FechaBaja.HasValue = False And
                         Not x.recibos.Any(Function(y) y.FechaVencimiento >= fechaLimite And y.FechaBaja.HasValue = False)
                         Join vp In db.vf_polizasextendidas On x.idPoliza Equals vp.idPoliza
                         Select New With {.NumeroPropuesta = vp.idPoliza, x.FechaIncorporacionPropuesta, vp.NumeroPoliza, vp.NumeroSuplemento, .FechaEfectoInicial = vp.FechaEfecto, vp.Tomador, vp.Ramo, .Compañia = vp.Compania, vp.Agente}).ToList()

            tsWPF.Utilidades.Varias.IEnumerableAExcel(query, ficheroPDF)

            ' Opens the file with whatever program the system associates with xlsx.
            Process.Start(ficheroPDF)
            End Using

            DevExpress.Xpf.Core.DXSplashScreen.Close()

        Catch ex As Exception
            ' The splash may never have opened, or may already be closed, when the exception
            ' occurs.
            If DevExpress.Xpf.Core.DXSplashScreen.IsActive Then DevExpress.Xpf.Core.DXSplashScreen.Close()
            ErrorNoControladoAp("GeneraExcelLiquidadoAgentesEF", ex)
            DevExpress.Xpf.Core.DXMessageBox.Show(ex.Message, "Error")
        End Try
    End Sub


End Class
