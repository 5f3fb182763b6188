Imports System.ComponentModel

Partial Public Class polizassg
    Implements INotifyPropertyChanged

    ' The screen binds the policy; these Refresca... methods tell it which helper fields the code changed. The first
    ' binding to the policy records the policyholder's helper fields as the screen shows them.
    Private _AlCambiar As PropertyChangedEventHandler
    Private _DatosTomadorMostrados As Dictionary(Of String, Object)
    Public Custom Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged
        AddHandler(value As PropertyChangedEventHandler)
            If _DatosTomadorMostrados Is Nothing Then _DatosTomadorMostrados = DatosTomadorTmp()
            _AlCambiar = CType([Delegate].Combine(_AlCambiar, value), PropertyChangedEventHandler)
        End AddHandler
        RemoveHandler(value As PropertyChangedEventHandler)
            _AlCambiar = CType([Delegate].Remove(_AlCambiar, value), PropertyChangedEventHandler)
        End RemoveHandler
        RaiseEvent(sender As Object, e As PropertyChangedEventArgs)
            _AlCambiar?.Invoke(sender, e)
        End RaiseEvent
    End Event

    Private Function DatosTomadorTmp() As Dictionary(Of String, Object)
        Return New Dictionary(Of String, Object) From {
            {NameOf(CifTomadorTmp), CifTomadorTmp}, {NameOf(RazonSocialTomadorTmp), RazonSocialTomadorTmp}, {NameOf(idSexoTomadorTmp), idSexoTomadorTmp},
            {NameOf(FechaNacimientoTomadorTmp), FechaNacimientoTomadorTmp}, {NameOf(FechaCarnetTomadorTmp), FechaCarnetTomadorTmp},
            {NameOf(DomicilioTomadorTmp), DomicilioTomadorTmp}, {NameOf(CodigoPostalTomadorTmp), CodigoPostalTomadorTmp},
            {NameOf(CodigoPoblacionTomadorTmp), CodigoPoblacionTomadorTmp}, {NameOf(PoblacionTomadorTmp), PoblacionTomadorTmp},
            {NameOf(ProvinciaTomadorTmp), ProvinciaTomadorTmp}, {NameOf(TelefonoTomador1Tmp), TelefonoTomador1Tmp},
            {NameOf(TelefonoTomador2Tmp), TelefonoTomador2Tmp}, {NameOf(EmailTomadorTmp), EmailTomadorTmp}}
    End Function

    ' Shows the policyholder's helper fields the code changed since the screen last showed them (a field being
    ' validated, whose new value is not in the policy yet, is left alone).
    Public Sub RefrescaDatosTomadorTMP()
        Dim actuales = DatosTomadorTmp()
        For Each d In actuales
            Dim antes As Object = Nothing
            If _DatosTomadorMostrados IsNot Nothing AndAlso _DatosTomadorMostrados.TryGetValue(d.Key, antes) AndAlso Equals(antes, d.Value) Then Continue For
            RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(d.Key))
        Next
        _DatosTomadorMostrados = actuales
    End Sub

    ' Shows the sub-agent after the code set or cleared it.
    Public Sub RefrescaNombreSubAgente()
        RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(NameOf(idSubAgente)))
        RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(NameOf(subagentes)))
    End Sub

    <NotMapped> Public Property idCompania_Nulable As Integer?
        Get
            Return If(idCompania = 0, CType(Nothing, Integer?), idCompania)
        End Get
        Set(value As Integer?)
            idCompania = value.GetValueOrDefault()
        End Set
    End Property

    <NotMapped> Public Property idAgente_Nulable As Integer?
        Get
            Return If(idAgente = 0, CType(Nothing, Integer?), idAgente)
        End Get
        Set(value As Integer?)
            idAgente = value.GetValueOrDefault()
        End Set
    End Property

    ' The policy's people by role (entidadespolizas rows of the policy).
    <NotMapped> Public ReadOnly Property EntidadPolizaTomador As entidadespolizas
        Get
            Return entidadespolizas.FirstOrDefault(Function(x) x.EsTomador)
        End Get
    End Property
    <NotMapped> Public ReadOnly Property EntidadPolizaConductor As entidadespolizas
        Get
            Return entidadespolizas.FirstOrDefault(Function(x) x.EsConductorHabitual)
        End Get
    End Property
    <NotMapped> Public ReadOnly Property EntidadPolizaConductorOcasional As entidadespolizas
        Get
            Return entidadespolizas.FirstOrDefault(Function(x) x.EsConductorOcasional)
        End Get
    End Property
    <NotMapped> Public ReadOnly Property EntidadPolizaPropietario As entidadespolizas
        Get
            Return entidadespolizas.FirstOrDefault(Function(x) x.EsPropietario)
        End Get
    End Property
    <NotMapped> Public ReadOnly Property Tomador As entidades
        Get
            Return EntidadPolizaTomador?.entidades
        End Get
    End Property
    <NotMapped> Public ReadOnly Property Conductor As entidades
        Get
            Return EntidadPolizaConductor?.entidades
        End Get
    End Property

    ' Copies the policyholder's data into the screen's temporary fields.
    Public Sub RellenaDatosTmpTomador(e As entidades)
        If e Is Nothing Then
            VaciaDatosTmpTomador()
            Return
        End If
        CifTomadorTmp = e.CIF
        RazonSocialTomadorTmp = e.RazonSocial
        EmailTomadorTmp = e.Email
        TelefonoTomador1Tmp = e.Telefono1
        TelefonoTomador2Tmp = e.Telefono2
        FechaNacimientoTomadorTmp = e.FechaNacimiento
        FechaCarnetTomadorTmp = e.FechaExpedicionCarnet
        idSexoTomadorTmp = e.idSexo
        Dim d = e.direcciones1
        DomicilioTomadorTmp = d?.Direccion
        CodigoPostalTomadorTmp = d?.CodigoPostal
        CodigoPoblacionTomadorTmp = d?.CodigoMunicipio
        PoblacionTomadorTmp = d?.municipios?.Nombre
        ProvinciaTomadorTmp = d?.municipios?.provincias?.Nombre
    End Sub

    Public Sub VaciaDatosTmpTomador()
        CifTomadorTmp = Nothing
        RazonSocialTomadorTmp = Nothing
        EmailTomadorTmp = Nothing
        TelefonoTomador1Tmp = Nothing
        TelefonoTomador2Tmp = Nothing
        FechaNacimientoTomadorTmp = Nothing
        FechaCarnetTomadorTmp = Nothing
        idSexoTomadorTmp = Nothing
        DomicilioTomadorTmp = Nothing
        CodigoPostalTomadorTmp = Nothing
        CodigoPoblacionTomadorTmp = Nothing
        PoblacionTomadorTmp = Nothing
        ProvinciaTomadorTmp = Nothing
    End Sub

    ' After a new supplement is saved (ucPolizaSG), the one it replaces (the previous number of the same policy and insurer) is
    ' superseded: TieneSuplementoPosterior, and unless already cancelled, FechaBaja on the new one's effect date with
    ' cause CABA.SUPL (the cancellation a rejected supplement later offers to undo). Saved by the caller.
    Public Sub MarcaSuplementoAnteriorSustituido(bd As gestionseltefenEntities)
        If NumeroSuplemento = 0 OrElse RechazoSuplemento Then Return
        Dim numero = NumeroPoliza, cia = idCompania, sup = NumeroSuplemento - 1
        Dim anterior = bd.polizassg.FirstOrDefault(Function(x) x.NumeroPoliza = numero AndAlso x.idCompania = cia AndAlso x.NumeroSuplemento = sup)
        If anterior Is Nothing Then Return
        anterior.TieneSuplementoPosterior = True
        If Not anterior.FechaBaja.HasValue Then
            anterior.FechaBaja = FechaEfecto
            anterior.idCausaBaja = bd.enumeraciones.First(Function(x) x.Codigo = "CABA.SUPL").idEnumeracion
        End If
    End Sub

    Public Function AListadoGenerico() As ListadoGenerico
        Dim t = Tomador
        Return New ListadoGenerico With {.NumeroPoliza = NumeroPoliza, .Compania = companias?.Nombre, .Ramo = ramos?.Descripcion, .Tomador = t?.RazonSocial,
            .CIFTomador = t?.CIF, .Telefono1 = t?.Telefono1, .Telefono2 = t?.Telefono2, .Email = t?.Email, .BienesAsegurados = BienesAsegurados,
            .Matricula = Matricula, .Agente = agentes?.Nombre, .FechaEfecto = FechaEfecto, .FechaVencimiento = FechaVencimiento, .FechaBaja = FechaBaja}
    End Function

    ' Claims the SEPA mandates not received: the user's live policies paid by bank (TIPP.BA, as ucPolizaSG warns) with
    ' no FechaMandato get one queued mail per sub-agent (or agent when the sub-agent has no address), replies to the
    ' user; returns the summary the screen shows, with the policies whose agent has no address.
    Public Shared Function GeneraEmailsMandatosSinRecibir(idUsuario As Integer) As String
        Using bd = gestionseltefenEntities.NuevoContexto()
            Dim idBanco = bd.enumeraciones.Where(Function(x) x.Codigo = "TIPP.BA").Select(Function(x) x.idEnumeracion).FirstOrDefault()
            Dim pols = bd.polizassg.Where(Function(p) p.idUsuario = idUsuario AndAlso p.FechaBaja Is Nothing AndAlso p.FechaMandato Is Nothing AndAlso p.idTipoPago.HasValue AndAlso p.idTipoPago.Value = idBanco AndAlso Not p.TieneSuplementoPosterior).OrderBy(Function(p) p.FechaEfecto).ToList()
            If pols.Count = 0 Then Return "No hay pólizas con el mandato SEPA sin recibir."
            Dim respuesta = bd.usuarios.Where(Function(u) u.idUsuario = idUsuario).Select(Function(u) u.email).FirstOrDefault()
            Dim cta = bd.cuentascorreo.FirstOrDefault(Function(x) x.Codigo = Utilidades.CuentaCorreoErrores)
            Dim resumen As New List(Of String)
            For Each g In pols.GroupBy(Function(p) If(String.IsNullOrEmpty(p.subagentes?.Email), If(p.agentes?.Email, ""), p.subagentes.Email))
                Dim lista = String.Join(vbCrLf, g.Select(Function(p) $"{p.NumeroPoliza} ({p.FechaEfecto:dd/MM/yyyy}) {p.Tomador?.RazonSocial}"))
                If g.Key <> "" Then correos.GeneraRegistroCorreo(bd, "Mandatos SEPA sin recibir", "Les rogamos nos remitan firmados los mandatos SEPA de estas pólizas:" & vbCrLf & lista, cta, g.Key, "", "", Nothing, False, respuesta, "")
                resumen.Add(If(g.Key = "", "Sin dirección de correo:", $"Correo a {g.Key}:") & vbCrLf & lista)
            Next
            Return String.Join(vbCrLf, resumen)
        End Using
    End Function

    ' Pólizas pagadas en compañía (ucComprobacionPolPagCIA): policies paid at the insurer (TIPP.CIA) whose dates cannot be right: expiry not
    ' after the start, or start after the cancellation. The screen's grid shows the policies themselves.
    Public Shared Function ListadoPolizasCIAsFechasInexistentes(bd As gestionseltefenEntities) As IEnumerable
        Dim idCia = bd.enumeraciones.Where(Function(x) x.Codigo = "TIPP.CIA").Select(Function(x) x.idEnumeracion).FirstOrDefault()
        Return bd.polizassg.Where(Function(p) p.idTipoPago = idCia AndAlso (p.FechaVencimiento <= p.FechaEfecto OrElse (p.FechaBaja.HasValue AndAlso p.FechaBaja.Value < p.FechaEfecto))).
            OrderBy(Function(p) p.NumeroPoliza).ToList()
    End Function
End Class

Partial Public Class entidadespolizas
    <NotMapped> Public ReadOnly Property CIF As String
        Get
            Return entidades?.CIF
        End Get
    End Property
End Class
