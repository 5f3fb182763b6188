' Loads a claim record into the control and fills the panels and grids tied to its policy.
' EstableceDCPrincipal either builds a new claim or loads the stored one by _idSiniestro. For a
' new claim, EstablecePoliza picks a policy and seeds a first action. EstableceDCHijos then binds
' the policy, its receipts, insured parties, actions and documents, and the claim becomes the
' DataContext last. Every query goes through the shared context bd that ObtieneBD creates. The two
' Compruebacampo checks refuse changes to opposing-party or workshop fields once the linked entity
' is already a client.
Imports System.Data.Entity
Imports System.Data.Objects
Imports System.Data.SqlClient
Imports System.Linq.Dynamic
Imports System.Windows
Imports DevExpress.Xpf.Grid
Imports DevExpress.Xpf.Printing
Imports bdGestionSeltefen
Imports tsl5.Mensajes
Imports tsl5.Extensiones.StringExtensions
Imports tsWPF

Partial Public Class ucSiniestro
    Inherits tsUserControl

#Region "DataContext"

    ''' <summary>
    ''' Without modify permission the actions and documents grids lose their new-item row, so no
    ''' rows can be added there. The MaxLength values cap what can be typed into the opposing-party
    ''' and workshop fields.
    ''' </summary>
    Public Overrides Sub Cargado()

        If Not PermisosConcedidos.Modificar Then
            tvGestiones.NewItemRowPosition = NewItemRowPosition.None
            tvDocumentos.NewItemRowPosition = NewItemRowPosition.None
        End If

        teCIFContrario.MaxLength = 20
        tbRazonSocialContrario.MaxLength = 100
        tbDomicilioContrario.MaxLength = 200
        tbTelefonoContrario1.MaxLength = 20
        tbTelefonoContrario2.MaxLength = 20
        tbEmailContrario.MaxLength = 100
        beCodigoPostalContrario.MaxLength = 10
        tbProvinciaContrario.MaxLength = 80
        tbPoblacionContrario.MaxLength = 80


        beCIFTaller.MaxLength = 20
        tbRazonSocialTaller.MaxLength = 100
        tbDomicilioTaller.MaxLength = 200
        tbTelefonoTaller.MaxLength = 20
        tbEmailTaller.MaxLength = 100
        beCodigoPostalTaller.MaxLength = 10
        tbProvinciaTaller.MaxLength = 80
        tbPoblacionTaller.MaxLength = 80

        Tipo_ucControlBusqueda = GetType(ucSiniestros)
    End Sub

    ''' <summary>
    ''' Returns Ins when a new claim is built and Upd when an existing one is loaded. Background is
    ''' passed on to EstableceDCHijos, where it suppresses the missing-receipt warning.
    ''' </summary>
    Public Overrides Function EstableceDCPrincipal(Optional Background As Boolean = False, Optional FuerzaNuevo As Boolean = False, Optional Refrescar As Boolean = False) As Comun.EstadosAplicacion

        Dim ra As siniestros

        Dim ModoLocal As Comun.EstadosAplicacion

        Dim idPoliza As Integer? = Nothing

        ' A new claim is built only when idLog has no value and either FuerzaNuevo is set or no
        ' claim id is stored. In every other case the stored claim id is loaded.
        If Not idLog.HasValue AndAlso (FuerzaNuevo OrElse Not _idSiniestro.HasValue) Then

            ra = New siniestros
            ra.FechaAlta = Utilidades.AhoraMysql(bd)
            ' First throws if no enumeration with this code exists, so a new claim cannot be built
            ' without it.
            ra.idTramitacion = (From x In bd.enumeraciones Where x.Codigo = "TIPTRA.CONVENCIONAL").First.idEnumeracion
            _idSiniestro = Nothing
            ' The splash screen is closed first because EstablecePoliza may open the policy dialog
            ' or a message box.
            If DevExpress.Xpf.Core.DXSplashScreen.IsActive Then DevExpress.Xpf.Core.DXSplashScreen.Close()
            EstablecePoliza(ra)

            ModoLocal = Comun.EstadosAplicacion.Ins

        Else

            Dim idSiniestro As Integer = _idSiniestro
            ra = (From x In bd.siniestros Where x.idSiniestro = idSiniestro).First

            ModoLocal = Comun.EstadosAplicacion.Upd

        End If

        ' For a new claim with a chosen policy, EstablecePoliza has already run EstableceDCHijos
        ' and set ra.idPoliza. The children are therefore bound a second time here, this time with
        ' the caller's Background flag.
        idPoliza = ra.idPoliza
        EstableceDCHijos(ra, idPoliza, Background)

        ' The DataContext is assigned only after the child grids and policy panel have been set
        ' up.
        Me.DataContext = ra

        Return ModoLocal

    End Function

    ''' <summary>
    ''' Lets the user choose the policy again for the claim already shown. Errors are logged and
    ''' also shown to the user.
    ''' </summary>
    Private Sub bePoliza_DefaultButtonClick(sender As Object, e As RoutedEventArgs) Handles bePoliza.DefaultButtonClick

        Try
            Dim ra As siniestros = Me.DataContext
            EstablecePoliza(ra)

        Catch ex As Exception
            FuncionesDinamicas.ErrorNoControladoAp(Me, ex)
            DevExpress.Xpf.Core.DXMessageBox.Show(ex.Message, "Error")
        End Try

    End Sub

    ''' <summary>
    ''' Acts only on open claims, meaning FechaCierre is Nothing. A preset _idPoliza takes priority
    ''' over the selection dialog. If the dialog is cancelled, idPoliza stays Nothing and the claim
    ''' is left unchanged. EstableceAlerta runs in every case.
    ''' </summary>
    Private Sub EstablecePoliza(ra As siniestros)

        Try
            Dim idPoliza As Integer? = Nothing

            If ra.FechaCierre Is Nothing Then

                If _idPoliza IsNot Nothing Then
                    idPoliza = _idPoliza
                Else
                    Dim dxwPolizas As New dxwPolizassg(bd)
                    If dxwPolizas.ShowDialog Then
                        idPoliza = dxwPolizas.idPoliza
                    End If
                End If

                If idPoliza IsNot Nothing Then
                    ' The FESTRO action is added only when the claim has no actions yet, so
                    ' choosing a policy again does not add it twice.
                    If ra.gestionessiniestros.Count = 0 Then

                        Dim Ahora As Date = Utilidades.AhoraMysql(bd)

                        Dim tiposgestionsiniestros As tiposgestionsiniestros = (From x In bd.tiposgestionsiniestros Where x.Codigo = "FESTRO").First

                        Dim fechaalta As Date = Utilidades.AhoraMysql(bd)

                        ra.gestionessiniestros.Add(New gestionessiniestros With {.FechaIntroduccion = fechaalta,
                                                                                      .FechaRealizacionAccion = fechaalta,
                                                                                          .idTipo = tiposgestionsiniestros.idTipoGestionSiniestro,
                                                                                          .idUsuarioCreador = Utilidades.dsc.idUsuario})
                    End If
                    EstableceDCHijos(ra, idPoliza, False)
                    cbCulpa.Focus()
                End If
            End If

            EstableceAlerta()

        Catch ex As Exception
            FuncionesDinamicas.ErrorNoControladoAp(Me, ex)
            DevExpress.Xpf.Core.DXMessageBox.Show(ex.Message, "Error")
        End Try

    End Sub

    ''' <summary>
    ''' Does nothing when the policy id is missing, zero or negative. Any failure is rethrown
    ''' wrapped, and the callers catch and show it.
    ''' </summary>
    Private Sub EstableceDCHijos(ra As siniestros, idpoliza As Integer?, background As Boolean)

        Try
            If idpoliza IsNot Nothing AndAlso idpoliza > 0 Then

                Dim p As polizassg


                p = (From x In bd.polizassg Where x.idPoliza = idpoliza).First

                ' Both the foreign key and the navigation property are set, so the binding to
                ' polizassg sees the new policy at once.
                ra.idPoliza = p.idPoliza
                ra.polizassg = p

                Dim idsCaba As List(Of Integer) = (From x In bd.enumeraciones
                                                   Where x.Codigo = "CABA.SUST" Or x.Codigo = "CABA.DES" Or x.Codigo = "CABA.DUP" Or
                                                         x.Codigo = "CABA.ER" Or x.Codigo = "CABA.PGO" Or x.Codigo = "CABA.05N" Or
                                                         x.Codigo = "CABA.PGD").Select(Function(X) X.idEnumeracion).ToList

                tiTomador.DataContext = ra.polizassg

                ' Receipts are matched by policy number, not by id, so receipts of every policy
                ' row sharing that number appear, newest effect date first.
                Dim recibosPoliza As List(Of recibos) = (From x In bd.recibos Where x.polizassg.NumeroPoliza = p.NumeroPoliza Order By x.FechaEfecto Descending).ToList
                gcRecibos.ItemsSource = recibosPoliza


                gcAsegurados.ItemsSource = ra.polizassg.entidadespolizas

                gcGestiones.ItemsSource = ra.gestionessiniestros
                gcDocumentos.ItemsSource = ra.documentossiniestros


                ' The reference date is the accident date when it is known; otherwise it is the
                ' current time.
                Dim FechaVigenciaEfecto As Date = Now
                If ra.FechaAccidente IsNot Nothing Then
                    FechaVigenciaEfecto = ra.FechaAccidente
                End If
                ' The warning appears only when no receipt takes effect on or before the reference
                ' date. Example: a claim whose receipts all take effect after the accident gets
                ' the warning, while one receipt taking effect before it is enough to suppress it.
                ' It is never shown in background loads.
                If Not background AndAlso Not recibosPoliza.Any(Function(X) X.FechaEfecto <= FechaVigenciaEfecto) Then
                    If DevExpress.Xpf.Core.DXSplashScreen.IsActive Then DevExpress.Xpf.Core.DXSplashScreen.Close()
                    DevExpress.Xpf.Core.DXMessageBox.Show("Atención. No existen recibos vigentes de la póliza seleccionada en la fecha del siniestro", "Atención")
                End If

                ' The policy was changed in code, so the editor is told to re-read its bound value
                ' from the source.
                bePoliza.GetBindingExpression(DevExpress.Xpf.Editors.ButtonEdit.EditValueProperty).UpdateTarget()

            End If

        Catch ex As Exception

            Throw New Exception(ex.Message, ex)

        End Try

    End Sub

    ''' <summary>
    ''' Uses reflection to read the stored value of the property named NombreCampo, with Nothing
    ''' read as empty. The method throws only when the opposing entity is an SA or SG client, the
    ''' stored value is not empty and the new value differs. Example: stored "B123" and new "B124"
    ''' throws, while an empty stored value accepts anything. A Nothing new value is skipped
    ''' entirely.
    ''' </summary>
    Private Sub CompruebaCampoEntidadContrario(NuevoValor As String, NombreCampo As String, ra As siniestros)

        If NuevoValor IsNot Nothing Then
            If ra.entidades IsNot Nothing AndAlso (ra.entidades.EsClienteSA Or ra.entidades.EsClienteSG) Then
                Dim NuevoValorStr As String = NuevoValor.NothingAVacio
                Dim ValorStr As String = CType(ra.GetType.GetProperty(NombreCampo).GetValue(ra, Nothing), String).NothingAVacio
                If Not ValorStr = "" Then
                    If Not NuevoValorStr = ValorStr Then
                        Throw New Exception("Datos del contrario no modificables al ser ya cliente")
                    End If
                End If
            End If
        End If

    End Sub


    ''' <summary>
    ''' Same rule as above, applied to the workshop entity entidades1. Here a Nothing new value is
    ''' not skipped: it becomes empty and is rejected whenever the stored value is non-empty.
    ''' </summary>
    Private Sub CompruebaCampoEntidadTaller(NuevoValor As String, NombreCampo As String, ra As siniestros)

        If ra.entidades1 IsNot Nothing AndAlso (ra.entidades1.EsClienteSA Or ra.entidades1.EsClienteSG) Then
            Dim NuevoValorStr As String = NuevoValor.NothingAVacio
            Dim ValorStr As String = CType(ra.GetType.GetProperty(NombreCampo).GetValue(ra, Nothing), String).NothingAVacio

            If Not ValorStr = "" Then
                If Not NuevoValorStr = ValorStr Then
                    Throw New Exception("Datos del taller no modificables al ser ya cliente")
                End If
            End If
        End If

    End Sub


    Public Overrides Function ObtieneBD() As Object

        ' The new context is kept in bd, which every query in this class reads.
        bd = bdGestionSeltefen.gestionseltefenEntities.NuevoContexto(False, False, True, Nothing, True, Nothing)
        Return bd

    End Function


    Public Overrides Function ObtienePermisos() As tsWPF.Permisos

        ' Permissions are looked up for the claims application key and the current user.
        Return bdGestionSeltefen.Utilidades.ObtienePermisos(bd, "AP.SINIESTROS-SG", bdGestionSeltefen.Utilidades.dsc.idUsuario)

    End Function

#End Region

End Class
