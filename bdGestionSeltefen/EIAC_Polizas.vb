' Policies sent by the insurers in EIAC files (ficheroscompanias rows): reading, saving and the summary mail.
Public Class EIAC_Polizas
    ' One row per record of the files (their content, in the layout of RegistrosFicheros.CamposPolizaEIAC) whose name
    ' holds busqueda, leaving out the processed ones when SoloNoProcesados. Correcto when the insurer is live and the row
    ' has a number, a known branch and a valid policyholder NIF (and, for a new policy, a known agent); Corregible when only
    ' the branch or the NIF's check fails; Mensaje says why. Files without content go into FicherosErroneos.
    Public Shared Function ImportaPolizasEIAC(bd As gestionseltefenEntities, SoloNoProcesados As Boolean, ficheros As List(Of ficheroscompanias), busqueda As String, ByRef FicherosErroneos As List(Of ficheroscompanias)) As List(Of PolizaEIAC_Seltefen)
        Dim lista As New List(Of PolizaEIAC_Seltefen)
        FicherosErroneos = New List(Of ficheroscompanias)
        For Each f In ficheros
            If SoloNoProcesados AndAlso f.FechaProcesado.HasValue Then Continue For
            If Not String.IsNullOrEmpty(busqueda) AndAlso Not If(f.NombreFichero, "").ToUpper().Contains(busqueda.ToUpper()) Then Continue For
            If String.IsNullOrWhiteSpace(f.Contenido) Then
                FicherosErroneos.Add(f)
                Continue For
            End If
            Dim idCia = f.idCompania
            Dim cia = bd.companias.FirstOrDefault(Function(x) x.idCompania = idCia)
            For Each linea In RegistrosFicheros.Lineas(f.Contenido)
                Dim pe As New PolizaEIAC_Seltefen With {.idCompania = idCia, .NombreCompania = cia?.Nombre, .NombreFichero = f.NombreFichero}
                lista.Add(pe)
                Try
                    RegistrosFicheros.Asigna(pe, linea, RegistrosFicheros.CamposPolizaEIAC)
                    pe.Mensaje = Comprueba(bd, pe, cia)
                Catch ex As FormatException
                    pe.Mensaje = "REGISTRO MAL FORMADO: " & ex.Message
                End Try
            Next
        Next
        Return lista
    End Function

    Private Shared Function Comprueba(bd As gestionseltefenEntities, pe As PolizaEIAC_Seltefen, cia As companias) As String
        Dim num = pe.NumeroPoliza, idCia = pe.idCompania, codigo = pe.CodigoRamo, sup As Integer
        If cia Is Nothing OrElse cia.FechaBaja.HasValue Then Return "COMPAÑÍA NO EXISTE O DE BAJA"
        If String.IsNullOrEmpty(num) Then Return "PÓLIZA SIN NÚMERO"
        If Not Integer.TryParse(If(pe.NumeroSuplemento, "0"), sup) Then Return "SUPLEMENTO NO NUMÉRICO: " & pe.NumeroSuplemento
        pe.Poliza = bd.polizassg.Where(Function(x) x.NumeroPoliza = num AndAlso x.idCompania = idCia).OrderByDescending(Function(x) x.NumeroSuplemento).FirstOrDefault()
        If pe.Poliza Is Nothing AndAlso Not bd.agentes.Any(Function(x) x.Codigo = pe.Agente) Then Return "PÓLIZA NUEVA SIN AGENTE CONOCIDO: " & pe.Agente
        If String.IsNullOrEmpty(pe.TomadorNif) Then Return "TOMADOR SIN NIF"
        ' The branch of the insurer's own code for it (ramosdgscompania, as ucRamoDGS maps it), else the branch of that code.
        Dim rc = bd.ramosdgscompania.FirstOrDefault(Function(x) x.CodigoEntidad = codigo AndAlso x.idCompania = idCia)
        pe.Ramo = If(rc Is Nothing, bd.ramos.FirstOrDefault(Function(x) x.Codigo = codigo), bd.ramos.FirstOrDefault(Function(x) x.idRamo = rc.idRamoSeltefen))
        pe.Corregible = True
        If pe.Ramo Is Nothing Then Return "RAMO NO EXISTE: " & codigo
        If Not (tsl5.Extensiones.StringExtensions.EsCIFValido(pe.TomadorNif) OrElse tsl5.Extensiones.StringExtensions.EsDNIValido(pe.TomadorNif)) Then Return "NIF DEL TOMADOR NO VÁLIDO: " & pe.TomadorNif
        pe.Correcto = True
        If pe.Poliza Is Nothing Then Return "PÓLIZA NUEVA"
        If sup > pe.Poliza.NumeroSuplemento Then Return "SUPLEMENTO NUEVO"
        Return If(pe.FechaBaja.HasValue, "PÓLIZA ANULADA POR LA COMPAÑÍA", "PÓLIZA EXISTENTE")
    End Function

    ' Each correct row: a new policy, or a new supplement (copied from the latest one with its people, as ucPolizaSG does,
    ' and superseding the one it replaces by its rule) when its number is higher, else the latest supplement; then its
    ' branch (and the insurer's code row, idRamoDGSCia), dates, payment form and policyholder (found by NIF or added,
    ' linked EsTomador) from the row. Rows with FechaBaja cancel the live policy with cause idCausaBaja;
    ' every row stamps the received date.
    Public Shared Sub GuardaPolizasEIAC(bd As gestionseltefenEntities, polizas As List(Of PolizaEIAC_Seltefen), idCausaBaja As Integer)
        Dim ahora = Utilidades.AhoraMysql(bd)
        For Each pe In polizas.Where(Function(x) x.Correcto)
            Dim num = pe.NumeroPoliza, idCia = pe.idCompania, sup = CInt(If(pe.NumeroSuplemento, "0"))
            Dim p = bd.polizassg.Where(Function(x) x.NumeroPoliza = num AndAlso x.idCompania = idCia).OrderByDescending(Function(x) x.NumeroSuplemento).FirstOrDefault()
            Dim nueva = p Is Nothing OrElse sup > p.NumeroSuplemento
            If nueva Then p = NuevaPoliza(bd, pe, p, sup, ahora)
            p.idRamo = If(pe.Ramo?.idRamo, p.idRamo)
            Dim codigo = pe.CodigoRamo
            Dim rc = bd.ramosdgscompania.FirstOrDefault(Function(x) x.CodigoEntidad = codigo AndAlso x.idCompania = idCia)
            If rc IsNot Nothing Then p.idRamoDGSCia = rc.idRamoDGSCompania
            If pe.FechaEfecto.HasValue Then p.FechaEfecto = pe.FechaEfecto.Value
            If pe.FechavtoProx.HasValue Then p.FechaVencimiento = pe.FechavtoProx.Value
            If p.FechaEfecto = Date.MinValue Then p.FechaEfecto = ahora.Date
            If p.FechaVencimiento = Date.MinValue Then p.FechaVencimiento = p.FechaEfecto.AddYears(1)
            If nueva Then p.MarcaSuplementoAnteriorSustituido(bd)
            Dim fp = pe.FormaPago
            Dim tco = bd.enumeraciones.FirstOrDefault(Function(x) x.gruposenumeraciones.Grupo = "TCO" AndAlso (x.Codigo = "TCO." & fp OrElse x.Descripcion = fp))
            If tco IsNot Nothing Then p.idTipoCobro = tco.idEnumeracion
            If Not String.IsNullOrEmpty(pe.matriculaAMPLIADA) Then p.Matricula = pe.matriculaAMPLIADA
            Tomador(bd, p, pe)
            If pe.FechaBaja.HasValue AndAlso Not p.FechaBaja.HasValue Then
                p.FechaBaja = pe.FechaBaja
                p.idCausaBaja = idCausaBaja
            End If
            p.FechaReciboCompania = ahora
            p.FechaModificacion = ahora
            bd.SaveChanges()
        Next
    End Sub

    Private Shared Function NuevaPoliza(bd As gestionseltefenEntities, pe As PolizaEIAC_Seltefen, base As polizassg, sup As Integer, ahora As Date) As polizassg
        Dim p As polizassg
        If base Is Nothing Then
            Dim ag = bd.agentes.First(Function(x) x.Codigo = pe.Agente)
            p = New polizassg With {.NumeroPoliza = pe.NumeroPoliza, .idCompania = pe.idCompania, .idAgente = ag.idAgente}
        Else
            p = CType(logs.Copia(base), polizassg)
            p.idPoliza = 0
            p.DescripcionSuplemento = Nothing
            p.RechazoSuplemento = False
            p.FechaBaja = Nothing
            p.idCausaBaja = Nothing
            p.FechaDocumentosSuplementoRevisado = Nothing
            p.FechaEnvioCompania = Nothing
            p.TieneSuplementoPosterior = False
            For Each ep In base.entidadespolizas
                p.entidadespolizas.Add(New entidadespolizas With {.idEntidad = ep.idEntidad, .idDireccion = ep.idDireccion, .EsTomador = ep.EsTomador, .EsPagador = ep.EsPagador,
                    .EsConductorHabitual = ep.EsConductorHabitual, .EsConductorOcasional = ep.EsConductorOcasional, .EsPropietario = ep.EsPropietario,
                    .Telefono1 = ep.Telefono1, .Telefono2 = ep.Telefono2, .Email = ep.Email, .Observaciones = ep.Observaciones})
            Next
            base.TieneSuplementoPosterior = True
        End If
        p.NumeroSuplemento = sup
        p.FechaIncorporacionPropuesta = ahora
        bd.polizassg.AddObject(p)
        Return p
    End Function

    ' The policyholder of the row (by NIF; added with the row's name and address when missing) as the policy's EsTomador link.
    Private Shared Sub Tomador(bd As gestionseltefenEntities, p As polizassg, pe As PolizaEIAC_Seltefen)
        Dim nif = pe.TomadorNif
        Dim t = p.EntidadPolizaTomador
        If t IsNot Nothing AndAlso t.entidades IsNot Nothing AndAlso t.entidades.CIF = nif Then Return
        Dim e = bd.entidades.FirstOrDefault(Function(x) x.CIF = nif)
        If e Is Nothing Then
            Dim razon = If(String.IsNullOrEmpty(pe.TomadorApellidos), pe.TomadorNombre, pe.TomadorApellidos & "," & pe.TomadorNombre)
            e = New entidades With {.CIF = nif, .Nombre = pe.TomadorNombre, .Apellidos = pe.TomadorApellidos, .RazonSocial = razon, .EsClienteSG = True,
                .direcciones1 = New direcciones With {.Direccion = pe.DomicilioRisgo}}
            bd.entidades.AddObject(e)
        End If
        If t Is Nothing Then
            p.entidadespolizas.Add(New entidadespolizas With {.entidades = e, .EsTomador = True})
        Else
            t.entidades = e
        End If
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
