Imports DevExpress.Xpf.Bars
Imports DevExpress.Xpf.Editors
Imports DevExpress.Xpf.Grid
Imports tsWPF

Partial Public Class ucPolizaSG
    Inherits tsWPF.tsUserControl


#Region "Campos Generales"

    '   Hay que poner siempre estos parámetros, además de los propios de cada ventana 

#End Region


    Private Sub apCL_Enlazar(ByVal Celda As EditGridCellData, ByVal Defecto As Boolean) Handles Me.Enlazar

        '   Este procedimiento se ejecuta automáticamente para definir los enlaces que van surgiendo. 
        '   Dentro, habrá un SELECTCASE sobre todos los enlaces disponibles, y para cada uno se puede
        '   lanzar el código que queremos que haga en el caso de ser pulsado
        Select Case Celda.Column.FieldName.ToLower
            Case "idpoliza"
                '   Abrir otra póliza
                '   Hay que recoger el fieldname del control del suplemento, no el de la púliza
                Dim idPoliza As Integer
                '   Si viene de cualquiera de los "tvSuplementos"
                If CType(Celda.View, TableView).Name = tvSuplementos.Name Then
                    ' Only cells from tvSuplementos read gcSuplementos. Any other idpoliza cell is
                    ' taken from gcOtrasPolizassg.
                    idPoliza = CType(gcSuplementos.CurrentItem, bdGestionSeltefen.vf_polizasextendidas).idPoliza
                Else
                    '   ¿Llegará desde algón otro punto de la ventana?. De momento, no
                    idPoliza = CType(gcOtrasPolizassg.CurrentItem, bdGestionSeltefen.vf_polizasextendidas).idPoliza
                End If
                Dim Poliza As New ucPolizaSG(idPoliza, Nothing, Nothing)
                FuncionesDinamicas.AbrirAp(Poliza, "")
            Case "numerorecibo" '   Se está seleccionando la celda correspondiente al número de recibo en cualquier grid o viñeta
                '   ¿Llegará desde algón otro punto de la ventana?. De momento, no
                Dim idRecibo As Integer = CType(gcRecibos.CurrentItem, bdGestionSeltefen.recibos).idRecibo
                Dim Recibo As New ucRecibo(idRecibo, Nothing, Nothing)
                FuncionesDinamicas.AbrirAp(Recibo, "")

            Case "idsiniestro"
                Dim idsiniestro As Integer = CType(gcSiniestros.CurrentItem, bdGestionSeltefen.siniestros).idSiniestro
                Dim s As New ucSiniestro(idsiniestro, Nothing)
                FuncionesDinamicas.AbrirAp(s, "")

            Case "entidades.cif" '   Se está seleccionando la celda correspondiente al Cliente en cualquier grid o viñeta
                Dim idEntidad As Integer = CType(gcAsegurados.CurrentItem, bdGestionSeltefen.entidadespolizas).entidades.idEntidad
                Dim Entidad As New ucEntidad(idEntidad)
                FuncionesDinamicas.AbrirAp(Entidad, "")

            Case "idlog"
                '   Abrir log
                Dim Log As bdGestionSeltefen.logs = CType(gcLogs.CurrentItem, bdGestionSeltefen.logs)
                ' The idLog goes as the third argument with no policy id, so the new screen opens
                ' as a log.
                Dim PolizaLog As New ucPolizaSG(Nothing, Nothing, Log.idLog)
                FuncionesDinamicas.AbrirAp(PolizaLog, "")

        End Select
    End Sub

    Private Sub apCL_EstadoCambiado(EstadoAnterior As EstadosCablin, EstadoNuevo As EstadosCablin)

        '   Dependiendo del estado al que pase el apunte (ALTA, MODIFICACIÓN,EDICIONTOTAL, CONSULTA, NAVEGACIÓN, etc)
        '   Pongo o quito privilegios para que el s.o. pueda hacer
        '   este control podrá ser usado por s.u., de forma que aunque esté con registo validado 
        '   podrá siempre modificarse. Aquellos campos que sólo debe tener s.u. bloquear con el if modosuperusuario
        GuardadoIniciado = False
        Select Case EstadoNuevo
            Case EstadosCablin.Consulta

                ' With _idLog set, the record is a change log. The field rules are skipped and
                ' adding insured is always disabled.
                If _idLog Is Nothing Then
                    ' This requires an enumeration with code CABA.SUPL, because First throws when
                    ' there is none.
                    If ra.idCausaBaja IsNot Nothing AndAlso ra.idCausaBaja = (From x In bd.enumeraciones Where x.Codigo = "CABA.SUPL").First.idEnumeracion Then
                        ' The following endorsement is the one with the lowest NumeroSuplemento
                        ' above this one for the same policy number and company. The cancellation
                        ' fields stay locked unless that endorsement exists and was rejected.
                        Dim pSuplementos As bdGestionSeltefen.polizassg = (From x In bd.polizassg Where x.NumeroPoliza = ra.NumeroPoliza And x.idCompania = ra.idCompania And
                                                              x.NumeroSuplemento > ra.NumeroSuplemento Order By x.NumeroSuplemento).FirstOrDefault
                        If pSuplementos Is Nothing OrElse Not pSuplementos.RechazoSuplemento Then
                            If Not Me.ModoSuperUsuario Then tsUserControl.EstableceSoloLectura(deFechaBaja, True)
                            If Not Me.ModoSuperUsuario Then tsUserControl.EstableceSoloLectura(cbCausaBaja, True)
                        End If
                    End If

                    ' For an endorsement (number above 0) the company is locked even for a super
                    ' user and the description is unlocked. For the base policy (0) both are
                    ' locked, except for a super user.
                    If ra.NumeroSuplemento > 0 Then
                        If Not Me.ModoSuperUsuario Then tsUserControl.EstableceSoloLectura(teDescripcionSuplemento, False)
                        tsUserControl.EstableceSoloLectura(cbcompania, True)
                    Else
                        If Not Me.ModoSuperUsuario Then tsUserControl.EstableceSoloLectura(cbcompania, True)
                        If Not Me.ModoSuperUsuario Then tsUserControl.EstableceSoloLectura(teDescripcionSuplemento, True)
                    End If
                    If ra.RechazoSuplemento Then
                        If Not Me.ModoSuperUsuario Then tsUserControl.EstableceSoloLectura(deFechaRecepcionCia, True)
                        If Not Me.ModoSuperUsuario Then tsUserControl.EstableceSoloLectura(ceRechazoSuplento, True)
                    End If

                    ' Unless the user is a super user or the active database id is sabado,
                    ' desarrollo or producción (compared in lower case), the insured buttons are
                    ' disabled while the rest of the form is switched by
                    ' EstableceSoloLectura(False). With And, every operand is evaluated.
                    If Not Me.ModoSuperUsuario And Not (bdGestionSeltefen.gestionseltefenEntities.bdga.id.ToLower = "sabado" Or bdGestionSeltefen.gestionseltefenEntities.bdga.id.ToLower = "desarrollo" Or bdGestionSeltefen.gestionseltefenEntities.bdga.id.ToLower = "producción") Then
                        btAñadirAseguradoExistente.IsEnabled = False
                        btNuevoAsegurado.IsEnabled = False
                        ' The save button's enabled state is captured before
                        ' EstableceSoloLectura(False) and written back to both save buttons
                        ' afterwards, so that call cannot leave saving enabled or disabled
                        ' differently from before.
                        Dim Guardado = Me.ContenedorAplicacion.btGuardar.IsEnabled
                        EstableceSoloLectura(False)
                        tvDocumentos.AllowEditing = True
                        Me.ContenedorAplicacion.btGuardar.IsEnabled = Guardado
                        Me.ContenedorAplicacion.btGuardarYBuscar.IsEnabled = Guardado

                    End If
                Else
                    EstableceSoloLectura(False)
                    btAñadirAseguradoExistente.IsEnabled = False
                    btNuevoAsegurado.IsEnabled = False
                End If
        End Select

        ' The alert is refreshed for every new state, not only for Consulta.
        Me.EstableceAlerta()

    End Sub

End Class
