Imports System.IO
Imports System.Runtime.CompilerServices
Imports System.Windows
Imports bdGestionSeltefen
Imports tsl5
Imports tsWPF.Utilidades
Imports DevExpress.Xpf.Core
Imports DevExpress.XtraReports.UI
Imports tsWPF

Partial Public Class ProcesosYListados

  Public Shared Sub GeneraExcelPolizasMatriculaDuplicada()
    Try
      DXSplashScreen.Show(Of tsWPF.SplashScreenJalberen)(WindowStartupLocation.CenterScreen)
      DXSplashScreen.SetState("Generando Listado ...")

      Dim NombreFichero As String = tsl5.Utilidades.ObtieneFicheroNoExistente(RutaTemporal, "PolizasMatriculaDuplicada", "xlsx")

      Using ctx As gestionseltefenEntities = gestionseltefenEntities.NuevoContextoCN(False, False, Nothing, True, Nothing)
      Dim fecha1 = Today
      ' First throws if no enumeration has code TCO.U. The catch below reports it. Policies with
      ' this collection type are left out.
      Dim idTipoCobro = ctx.enumeraciones.First(Function(x) x.Codigo = "TCO.U").idEnumeracion

      ' Runs in the database and loads each policy's receipts eagerly, so the loops below work in
      ' memory. A pending receipt is one that is not cancelled and falls due today or later.
      Dim listad = ctx.polizassg.Include("recibos").Where(Function(x) x.ramos.enumeraciones.Codigo = "FAMRAM.AU" AndAlso x.Matricula IsNot Nothing AndAlso x.Matricula <> "" AndAlso x.NumeroPoliza IsNot Nothing AndAlso x.idTipoCobro <> idTipoCobro AndAlso x.NumeroPoliza <> "" AndAlso x.FechaBaja.HasValue = False AndAlso x.recibos.Any() AndAlso (x.recibos.Any(Function(y) y.FechaBaja.HasValue = False AndAlso y.FechaVencimiento >= fecha1))).ToList

      ' Keeps only plates shared by two or more policies.
      Dim listadofinal = listad.GroupBy(Function(p) p.Matricula).Where(Function(x) x.Count() > 1).ToList
      Dim Resul As New List(Of polizassg)

      For Each Grupo In listadofinal
        For Each Poliza In Grupo
          Dim lstRecibosPoliza = Poliza.recibos.Where(Function(z) z.FechaBaja.HasValue = False AndAlso z.FechaVencimiento >= fecha1).ToList
          ' This query is deferred and is evaluated again on every Any call below. The policy's
          ' own receipts are left out, or each of them would match itself.
          Dim ListRecibosOtraPoliza = Grupo.Where(Function(p) p IsNot Poliza).SelectMany(Function(p) p.recibos).Where(Function(y) y.FechaBaja.HasValue = False AndAlso y.FechaVencimiento >= fecha1)

          'linq que busca en recibos de la poliza y recorre el grupo(listado de polizas matricula duplicada) y recibos de cada 
          'poliza para encontrar coincidencias
          For Each recibo In lstRecibosPoliza
            If ListRecibosOtraPoliza.Any(Function(z) z.VencimientoTexto = recibo.VencimientoTexto AndAlso z.ImporteTexto = recibo.ImporteTexto) Then
              'existe un recibo igual con una de las otras polizas del grupo(polizas duplicadas)
              Resul.Add(Poliza)
              ' Stops after the first match, so each policy is added at most once.
              Exit For
            End If
          Next

        Next
      Next

      If Resul.Count > 0 Then

        Dim ListGen = Resul.Select(Function(x) x.AListadoGenerico).ToList
        Dim bytesExcel() = Varias.IEnumerableAExcel(ListGen)

        File.WriteAllBytes(NombreFichero, bytesExcel)

        DXSplashScreen.Close()
        System.Diagnostics.Process.Start(NombreFichero)
      Else
        DXSplashScreen.Close()
        DXMessageBox.Show("No hay Datos que mostrar", "Atención")
      End If
      End Using
    Catch ex As Exception
      ' The error may come after the splash was already closed.
      If DXSplashScreen.IsActive Then
        DXSplashScreen.Close()
      End If
      FuncionesDinamicas.ErrorNoControladoAp("GeneraExcelProduccionEFSeltefen", ex)
      DXMessageBox.Show(ex.Message, "Error")
    End Try
  End Sub


End Class
