' Policies sent by the insurers in EIAC files (ficheroscompanias rows): reading, saving and the summary mail.
Public Class EIAC_Polizas
    ' Parsing the files' EIAC policy records needs the EIAC record layout, which is not in this program.
    Public Shared Function ImportaPolizasEIAC(bd As gestionseltefenEntities, SoloNoProcesados As Boolean, ficheros As List(Of ficheroscompanias), busqueda As String, ByRef FicherosErroneos As List(Of ficheroscompanias)) As List(Of PolizaEIAC_Seltefen)
        Throw New NotSupportedException("No se pueden leer las pólizas EIAC: el formato del registro de pólizas EIAC no está en este programa; lo leían las librerías ProcesosEIAC, que no se incluyen.")
    End Function

    ' Cancels, with cause idCausaBaja, the live policies whose EIAC row says they are cancelled (FechaBaja) and
    ' stamps the received date on the rest; marks nothing when the list is empty.
    Public Shared Sub GuardaPolizasEIAC(bd As gestionseltefenEntities, polizas As List(Of PolizaEIAC_Seltefen), idCausaBaja As Integer)
        For Each pe In polizas.Where(Function(x) x.Correcto)
            Dim num = pe.NumeroPoliza, idCia = pe.idCompania
            Dim p = If(pe.Poliza, bd.polizassg.Where(Function(x) x.NumeroPoliza = num AndAlso x.idCompania = idCia).OrderByDescending(Function(x) x.NumeroSuplemento).FirstOrDefault())
            If p Is Nothing Then Continue For
            If pe.FechaBaja.HasValue AndAlso Not p.FechaBaja.HasValue Then
                p.FechaBaja = pe.FechaBaja
                p.idCausaBaja = idCausaBaja
            End If
            p.FechaReciboCompania = Utilidades.AhoraMysql(bd)
        Next
        bd.SaveChanges()
    End Sub

    ' Queues the summary of an incorporation to the insurer-files address (enumeraciones CONF.EMAILEIAC).
    Public Shared Sub GeneraEmailPolizasIncorporadas(Cia As companias, correctas As List(Of PolizaEIAC_Seltefen), incorrectas As List(Of PolizaEIAC_Seltefen))
        Using bd = gestionseltefenEntities.NuevoContexto()
            Dim destino = bd.enumeraciones.Where(Function(x) x.Codigo = "CONF.EMAILEIAC").Select(Function(x) x.ValorAlfabetico1).FirstOrDefault()
            If String.IsNullOrEmpty(destino) Then Return
            Dim cta = bd.cuentascorreo.FirstOrDefault(Function(x) x.Codigo = Utilidades.CuentaCorreoErrores)
            Dim cuerpo As New Text.StringBuilder
            cuerpo.AppendLine($"Pólizas incorporadas de {Cia?.Nombre}: {correctas.Count}")
            For Each p In correctas
                cuerpo.AppendLine($"  {p.NumeroPoliza} {p.NumeroSuplemento} {p.TomadorNombre} {p.TomadorApellidos}")
            Next
            cuerpo.AppendLine($"Pólizas con errores: {incorrectas.Count}")
            For Each p In incorrectas
                cuerpo.AppendLine($"  {p.NumeroPoliza} {p.NumeroSuplemento}: {p.Mensaje}")
            Next
            correos.GeneraRegistroCorreo(bd, $"Incorporación de pólizas EIAC {Cia?.Nombre}", cuerpo.ToString(), cta, destino, "", "", Nothing, False, "", "")
        End Using
    End Sub
End Class
