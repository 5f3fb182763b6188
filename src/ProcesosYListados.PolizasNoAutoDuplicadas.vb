' Builds an Excel list of active non-auto policies that look duplicated and opens it, or says
' there is nothing to show. Candidate policies are loaded from the database, then grouped in
' memory by policyholder and branch. A policy is kept when one of its receipts that is still due
' shares a due date with a live receipt of another policy in its group. A splash screen shows
' during the work and is closed on every exit path, including errors.
Imports GestionSeltefen.Constantes
Imports DevExpress.Xpf.Grid
Imports DevExpress.Xpf.Core
Imports DevExpress.XtraSplashScreen
Imports bd = bdGestionSeltefen
Imports jsonObjetos
Imports System.Reflection.Emit
Imports tsWPF
Imports DevExpress.XtraRichEdit
Imports System.Linq.Dynamic
Imports System.Data.Objects
Imports System.Data.Entity
Imports DevExpress.Mvvm.UI
Imports System.Windows
Imports DevExpress.Office
Imports DevExpress.Xpo
Imports System.Data.Entity.Core.Objects.DataClasses
Imports ClosedXML
Imports ClosedXML.Excel
Imports System.IO


Partial Public Class ProcesosYListados
    Public Shared Sub GeneraExcelPolizasNoAutoDuplicadas()
        Try
            DXSplashScreen.Show(Of tsWPF.SplashScreenJalberen)(WindowStartupLocation.CenterScreen)
            DXSplashScreen.SetState("Generando Listado ...")

            Dim nombreFichero = tsl5.Utilidades.ObtieneFicheroNoExistente(Comun.RutaTemporal, "PolizasMatriculaDuplicada", "xlsx")

            Using bdatos = bd.gestionseltefenEntities.NuevoContextoCN

            Dim FechaEfecto = Today
            ' First throws if no enumeration has code TCO.U, and the Catch below reports it.
            ' Policies with that collection type are left out.
            Dim idEnumeracionAutoCorrecto As Integer = bdatos.enumeraciones.First(Function(x) x.Codigo = "TCO.U").idEnumeracion

            Dim lp = From x In bdatos.polizassg.Include("recibos")
                     Where x.ramos.enumeraciones.Codigo <> "FAMRAM.AU" AndAlso
                     x.NumeroPoliza IsNot Nothing AndAlso
                     x.idTipoCobro <> idEnumeracionAutoCorrecto AndAlso
                     x.NumeroPoliza <> "" AndAlso
                     x.FechaBaja.HasValue = False AndAlso
                     x.recibos.Any AndAlso
                     x.recibos.Any(Function(y) y.FechaBaja.HasValue = False AndAlso y.FechaVencimiento >= FechaEfecto)

            Dim ltemp = lp.ToList
            ' Anonymous-type keys compare by value, so each group holds policies with the same
            ' policyholder entity and branch. Single-policy groups are dropped.
            Dim lpolizasduplicadas = ltemp.GroupBy(Function(x) New With {Key .idTomador = x.Tomador.idEntidad, Key x.idRamo}).Where(Function(x) x.Count > 1).ToList
            Dim lpss As New List(Of bd.polizassg)

            For Each p In lpolizasduplicadas
                For Each ps In p 'cada poliza de la lista d duplicadas
                    Dim lprm = ps.recibos.Where(Function(x) x.FechaBaja.HasValue = False AndAlso x.FechaVencimiento >= FechaEfecto).ToList
                    ' These are the receipts of the other policies in the same group that are not
                    ' cancelled, whatever their due date.
                    Dim lrnoanulados = p.SelectMany(Function(x) x.recibos).Where(Function(x) x.FechaBaja.HasValue = False AndAlso Not ps.recibos.Contains(x))
                    For Each r In lprm
                        ' For example, two policies of one holder and branch that each have a live
                        ' receipt with the same due date are both listed. Exit For stops a policy
                        ' from being added twice.
                        If lrnoanulados.Any(Function(y) y.FechaVencimiento = r.FechaVencimiento) Then
                            lpss.Add(ps)
                            Exit For
                        End If
                    Next
                Next
            Next

            'para ver las polizas lp
            'si mas de una con misma ent y ramo

            If lpss.Count > 0 Then
                Dim ldg = lpss.Select(Function(x) x.AListadoGenerico).ToList()
                Dim bytesExcel As Byte() = tsWPF.Utilidades.Varias.IEnumerableAExcel(ldg)
                IO.File.WriteAllBytes(nombreFichero, bytesExcel)

                DXSplashScreen.Close()
                Process.Start(nombreFichero)
            Else
                DXSplashScreen.Close()
                DXMessageBox.Show("No hay Datos que mostrar", "Atención")
            End If
            End Using
        Catch ex As Exception
            ' The failure may come before or after the splash was closed, so it is closed only if
            ' it is still shown.
            If DXSplashScreen.IsActive Then
                DXSplashScreen.Close()
            End If
            FuncionesDinamicas.ErrorNoControladoAp("GeneraExcelProduccionEFSeltefen", ex)
            DXMessageBox.Show(ex.Message, "Error")
        End Try
    End Sub
End Class
