' Validates each edited field of the claim form, which is bound to a siniestros record, before the
' value is accepted. The handler clears the field's previous error, requires that the client's
' policy is already set, and then switches on the lowercased field name. Opposing-party fields are
' checked against the newest supplement of the opposing party's policy when that policy exists.
' CIF fields link an existing entity from bd. Postal codes are checked and resolved to a
' municipality, sometimes through dialogs. Every rule signals failure by throwing, and the single
' Catch turns that exception into the control's validation error.
Imports DevExpress.Xpf.Editors
Imports DevExpress.Xpf.Core
Imports System.Linq.Dynamic
Imports DevExpress.Xpf.Grid
Imports System.Windows.Threading
Imports tsWpf.tsFunciones
Imports bdGestionSeltefen
Imports tsWpf
Imports System.Windows.Baml2006
Imports System.Windows.Markup
Imports DevExpress.Xpf.Spreadsheet
Imports System.Windows
Imports System.Linq.Expressions
Imports System.Reflection.Emit
Imports tsl5.Extensiones

Partial Public Class ucSiniestro
    Inherits tsWPF.tsUserControl

    ''' <summary>
    ''' Runs for each ValidarControl event. Outcomes reach the caller through e.IsValid and the two
    ''' ByRef arguments, ErrorValidacion and ValorOriginalCambiado.
    ''' </summary>
    Private Sub ucSiniestro_ValidarControl(sender As Object, e As DevExpress.Xpf.Editors.ValidationEventArgs, ByRef ErrorValidacion As tsWPF.ErrorValidacion, ByRef ValorOriginalCambiado As Object) Handles Me.ValidarControl
        'Al validar el control,actualiza el valor del source y si hay error de validación muestra el mensaje de error
        Dim pTs As PropiedadesTS = sender.parent.propiedadests
        Try
            If pTs IsNot Nothing Then
                ' Clears the error stored under the same "validando-" key that the Catch creates.
                ' Without this, a corrected value would keep showing the old error.
                Me.ErroresValidacion.EliminaError("validando-" & pTs.NombreCampo)
                Dim siniestro As bdGestionSeltefen.siniestros = CType(Me.DataContext, bdGestionSeltefen.siniestros)
                ' Every field, the accident date included, is rejected until the client's policy
                ' is chosen. The thrown message becomes the field's validation error.
                If siniestro.idPoliza_Nulable Is Nothing Then Throw New Exception("Introduzca primero el nº de póliza")
                'Segun sea la propiedad validada se hacen los cambios en una po otra si tuviera que tener alguna correlación
                Select Case pTs.NombreCampo.ToLower
                    Case "fechaaccidente"
                        ' Uses the database server's current date with the time dropped, so only
                        ' calendar days are compared. A value of tomorrow fails, while today at
                        ' any hour passes.
                        Dim fechahoy As Date = bdGestionSeltefen.Utilidades.AhoraMysql(bd).Date
                        If e.Value IsNot Nothing AndAlso CDate(e.Value).Date > fechahoy Then Throw New Exception("La fecha del accidente no puede ser posterior a hoy")
                    Case "numeropolizacontrario"
                        ' The opposing party's temporary values are reset first. An empty or
                        ' rejected policy number therefore still leaves them cleared.
                        siniestro.ReiniciaValoresTMPContrario()
                        If e.Value IsNot Nothing Then
                            Dim numeroPoliza As String = e.Value.ToString
                            If numeroPoliza <> "" Then
                                If siniestro.idPoliza_Nulable Is Nothing Then Throw New Exception("Introduzca primero el nº de póliza")
                                ' The number is compared with the client's own policy number.
                                If e.Value.ToString = siniestro.polizassg.NumeroPoliza Then Throw New Exception("La poliza del contrario no puede ser la misma que la del cliente")
                                If bd.polizassg.Any(Function(X) X.NumeroPoliza = numeroPoliza) Then
                                    ' Several rows can share one policy number with different
                                    ' NumeroSuplemento values; the highest one is taken. For
                                    ' supplements 0, 1 and 2, the row with 2 is used.
                                    Dim poliza = bd.polizassg.Where(Function(X) X.NumeroPoliza = numeroPoliza).OrderByDescending(Function(x) x.NumeroSuplemento).First
                                    ' Fills the opposing party from that policy's holder, vehicle,
                                    ' insured goods and company. An unknown number fills nothing.
                                    With siniestro
                                        .entidades = poliza.Tomador
                                        .CifContrarioTmp = poliza.Tomador.CIF
                                        .MatriculaContrario = poliza.Matricula
                                        .BienContrario = poliza.BienesAsegurados
                                        .CiaContrario = poliza.companias.Nombre
                                    End With
                                End If
                            End If
                        End If
                    Case "cifcontrariotmp"
                        'Si el cif ya existe como cliente y es distinto, cargamos dicha entidad en la póliza
                        Dim poliza As polizassg = Nothing
                        ' Uses the same newest-supplement lookup. poliza stays Nothing when the
                        ' opposing number is empty or not found, and then the lock check below
                        ' does not apply.
                        If siniestro.NumeroPolizaContrario.NothingAVacio <> "" AndAlso bd.polizassg.Any(Function(X) X.NumeroPoliza = siniestro.NumeroPolizaContrario) Then _
                            poliza = bd.polizassg.Where(Function(X) X.NumeroPoliza = siniestro.NumeroPolizaContrario).OrderByDescending(Function(x) x.NumeroSuplemento).First
                        If e.Value IsNot Nothing Then
                            'Como el cif se va a comparar en mayúsculas convertimos
                            Dim cif As String = tsl5.Utilidades.CalculoLetraCif(e.Value)
                            ' When the opposing party is already a client with a CIF, only that
                            ' CIF is accepted.
                            If poliza IsNot Nothing AndAlso poliza.Tomador.CIF <> "" AndAlso poliza.Tomador.CIF <> cif Then
                                Throw New Exception("El cif del contrario no modificables al ser ya cliente")
                            End If
                            ' The opposing party may not have the same CIF as the policy holder of
                            ' the claim.
                            If cif = siniestro.polizassg.Tomador.CIF Then Throw New Exception("El contrario no puede ser el mismo que el tomador")
                            ' For a CIF that matches an existing entity, the temporary values are
                            ' cleared and that entity is linked. For an unknown CIF, the values
                            ' already typed are kept.
                            If cif <> "" AndAlso bd.entidades.Any(Function(x) x.CIF = cif) Then
                                siniestro.ReiniciaValoresTMPContrario()
                                If bd.entidades.Any(Function(x) x.CIF = cif) Then
                                    siniestro.entidades = bd.entidades.First(Function(x) x.CIF = cif)
                                End If
                            End If
                            ' When the normalised CIF differs from what was typed, the normalised
                            ' CIF is stored. Setting ValorOriginalCambiado tells the caller that
                            ' the edited value was replaced.
                            If cif <> e.Value.ToString Then
                                siniestro.CifContrarioTmp = cif
                                ValorOriginalCambiado = cif
                            End If
                        Else
                            ' Emptying the CIF unlinks the entity and clears all temporary
                            ' opposing-party data.
                            siniestro.entidades = Nothing
                            siniestro.ReiniciaValoresTMPContrario()
                        End If
                    Case "ciacontrario"
                        Dim poliza As polizassg = Nothing
                        If siniestro.NumeroPolizaContrario.NothingAVacio <> "" AndAlso bd.polizassg.Any(Function(X) X.NumeroPoliza = siniestro.NumeroPolizaContrario) Then _
                               poliza = bd.polizassg.Where(Function(X) X.NumeroPoliza = siniestro.NumeroPolizaContrario).OrderByDescending(Function(x) x.NumeroSuplemento).First
                        ' When the opposing policy is known, the company name must equal that
                        ' policy's company. DirectCast requires the edited value to be a String.
                        If poliza IsNot Nothing AndAlso poliza.companias.Nombre <> DirectCast(e.Value, String) Then Throw New Exception("La Compañía del contrario no es modificable al ser ya cliente")
                    Case "matriculacontrario"
                        Dim poliza As polizassg = Nothing
                        If siniestro.NumeroPolizaContrario.NothingAVacio <> "" AndAlso bd.polizassg.Any(Function(X) X.NumeroPoliza = siniestro.NumeroPolizaContrario) Then _
                               poliza = bd.polizassg.Where(Function(X) X.NumeroPoliza = siniestro.NumeroPolizaContrario).OrderByDescending(Function(x) x.NumeroSuplemento).First
                        ' The plate is locked only when the known opposing policy has a non-empty
                        ' plate.
                        If poliza IsNot Nothing AndAlso poliza.Matricula <> "" AndAlso poliza.Matricula <> DirectCast(e.Value, String) Then Throw New Exception("La matrícula del contrario no modificables al ser ya cliente")

                    Case "domiciliocontrariotmp", "emailcontrariotmp", "telefonocontrario1tmp", "telefonocontrario2tmp"
                        ' These four fields are only passed on to CompruebaCampoEntidadContrario,
                        ' together with the field name and the claim.
                        CompruebaCampoEntidadContrario(e.Value, pTs.NombreCampo, siniestro)

                    Case "codigopostalcontrariotmp"
                        CompruebaCampoEntidadContrario(e.Value, pTs.NombreCampo, siniestro)
                        'Calculamos los atributos del código postal y se lo asignamos al objeto que valida
                        If e.Value IsNot Nothing AndAlso e.Value.ToString <> "" AndAlso e.Value.ToString <> siniestro.CodigoPostalContrarioTmp Then
                            Dim cpContrario As String = e.Value.ToString
                            ' A valid code has exactly 5 characters, and its first two must be a
                            ' province code in bd.provincias. For example, "28001" is checked
                            ' against province "28".
                            If cpContrario.Length <> 5 Then Throw New PKICOAS.TSException("El código postal no es correcto", "ERROR_SIMPLE.CODIGOPOSTAL_CONTRARIO_INCORRECTO", Nothing)
                            Dim provinciaContrario As String = cpContrario.Substring(0, 2)
                            If Not bd.provincias.Any(Function(x) x.CodigoProvincia = provinciaContrario) Then _
                                                              Throw New PKICOAS.TSException("El código postal no es correcto", "ERROR_SIMPLE.CODIGOPOSTAL_CONTRARIO_INCORRECTO", Nothing)
                            ' The number of matching rows decides the path. With 0, a dialog
                            ' offers to add the code. With 1, its municipality is used directly.
                            ' With more than one, the user picks a municipality. Cancelling either
                            ' dialog rejects the code.
                            Select Case bd.codigospostales.Where(Function(x) x.CodigoPostal = cpContrario).Count
                                Case 0
                                    Dim Agregar As New dxwAgregarNuevoCodigoPostal(cpContrario)
                                    If Agregar.ShowDialog Then
                                        ' This expects the dialog to have saved the code to bd. If
                                        ' no row is found, First throws and the Catch reports that
                                        ' as the validation error.
                                        Dim codigopostal = bd.codigospostales.First(Function(x) x.CodigoPostal = cpContrario)
                                        siniestro.CodigoPoblacionContrarioTmp = codigopostal.CodigoMunicipio
                                    Else
                                        Throw New PKICOAS.TSException("El código postal no es correcto", "ERROR_SIMPLE.CODIGOPOSTAL_CONTRARIO_INCORRECTO", Nothing)
                                    End If
                                Case 1
                                    Dim codigopostal2 = bd.codigospostales.First(Function(x) x.CodigoPostal = cpContrario)
                                    siniestro.CodigoPoblacionContrarioTmp = codigopostal2.CodigoMunicipio
                                Case Else
                                    Dim municipios As New dxwMunicipios(bd, cpContrario)
                                    If municipios.ShowDialog Then
                                        siniestro.CodigoPoblacionContrarioTmp = municipios.CodigoMunicipio
                                    Else
                                        Throw New PKICOAS.TSException("El código postal del contrario no es correcto", "ERROR_SIMPLE.CODIGOPOSTAL_CONTRARIO_INCORRECTO", Nothing)
                                    End If
                            End Select
                        End If

                    'Al modificar el cif
                    Case "ciftallertmp"
                        ' Follows the same flow as the opposing-party CIF for the workshop, with
                        ' two differences: a match with the policy holder only shows a warning,
                        ' and there is no policy lock.
                        If e.Value IsNot Nothing Then
                            'Como el cif se va a comparar en mayúsculas convertimos
                            Dim cif As String = tsl5.Utilidades.CalculoLetraCif(e.Value)
                            If cif = siniestro.polizassg.Tomador.CIF Then
                                DXMessageBox.Show("Atención el taller es el mismo que el tomador, compruebe que esto es correcto", "Atención")
                            End If
                            If cif <> "" AndAlso bd.entidades.Any(Function(x) x.CIF = cif) Then
                                ' The workshop's temporary values are cleared before the existing
                                ' entity is linked through entidades1.
                                siniestro.ReiniciaValoresTMPTaller()
                                If bd.entidades.Any(Function(x) x.CIF = cif) Then
                                    Dim entidad = bd.entidades.First(Function(x) x.CIF = cif)
                                    siniestro.entidades1 = entidad
                                End If
                            End If
                            If cif <> e.Value.ToString Then
                                siniestro.CifTallerTmp = cif
                                ' Reports the normalised CIF back to the caller, as is done for
                                ' the opposing party.
                                ValorOriginalCambiado = cif
                            End If
                        Else
                            ' Emptying the workshop CIF unlinks the entity and resets its
                            ' temporary data.
                            siniestro.entidades1 = Nothing
                            siniestro.ReiniciaValoresTMPTaller()
                        End If
                    Case "domiciliotallertmp"
                        ' The address, email and phone fields of the workshop are only handed to
                        ' CompruebaCampoEntidadTaller.
                        CompruebaCampoEntidadTaller(e.Value, pTs.NombreCampo, siniestro)

                    Case "emailtallertmp"
                        CompruebaCampoEntidadTaller(e.Value, pTs.NombreCampo, siniestro)

                    Case "telefonotallertmp"
                        CompruebaCampoEntidadTaller(e.Value, pTs.NombreCampo, siniestro)

                    Case "codigopostaltallertmp"
                        CompruebaCampoEntidadTaller(e.Value, pTs.NombreCampo, siniestro)
                        ' Mirrors the opposing-party postal code logic, but uses the workshop's
                        ' fields and error codes. The resolved municipality goes to
                        ' CodigoPoblacionTallerTmp.
                        If e.Value IsNot Nothing AndAlso e.Value.ToString <> "" AndAlso e.Value.ToString <> siniestro.CodigoPostalTallerTmp Then
                            Dim cpTaller As String = e.Value.ToString
                            If cpTaller.Length <> 5 Then Throw New PKICOAS.TSException("El código postal del taller no es correcto", "ERROR_SIMPLE.CODIGOPOSTAL_TALLER_INCORRECTO", Nothing)
                            Dim provinciaTaller As String = cpTaller.Substring(0, 2)
                            If Not bd.provincias.Any(Function(x) x.CodigoProvincia = provinciaTaller) Then _
                                                              Throw New PKICOAS.TSException("El código postal del taller no es correcto", "ERROR_SIMPLE.CODIGOPOSTAL_TALLER_INCORRECTO", Nothing)
                            ' The same rules apply: 0 rows opens the add dialog, 1 row is used
                            ' directly, and more opens the picker. A cancel rejects the code.
                            Select Case bd.codigospostales.Where(Function(x) x.CodigoPostal = cpTaller).Count
                                Case 0
                                    Dim Agregar As New dxwAgregarNuevoCodigoPostal(cpTaller)
                                    If Agregar.ShowDialog Then
                                        Dim codigopostal = bd.codigospostales.First(Function(x) x.CodigoPostal = cpTaller)
                                        siniestro.CodigoPoblacionTallerTmp = codigopostal.CodigoMunicipio
                                    Else
                                        Throw New PKICOAS.TSException("El código postal del taller no es correcto", "ERROR_SIMPLE.CODIGOPOSTAL_TALLER_INCORRECTO", Nothing)
                                    End If
                                Case 1
                                    Dim codigopostal2 = bd.codigospostales.First(Function(x) x.CodigoPostal = cpTaller)
                                    siniestro.CodigoPoblacionTallerTmp = codigopostal2.CodigoMunicipio
                                Case Else
                                    Dim municipios As New dxwMunicipios(bd, cpTaller)
                                    If municipios.ShowDialog Then
                                        siniestro.CodigoPoblacionTallerTmp = municipios.CodigoMunicipio
                                    Else
                                        Throw New PKICOAS.TSException("El código postal del taller no es correcto", "ERROR_SIMPLE.CODIGOPOSTAL_TALLER_INCORRECTO", Nothing)
                                    End If
                            End Select
                        End If
                End Select

            End If
        Catch ex As Exception
            ' Every exception, whether a plain Exception or a TSException, becomes a Critical
            ' error under the key "validando-" plus the field name. The text shown is ex.Message.
            ErrorValidacion = New tsWPF.ErrorValidacion("validando-" & If(pTs IsNot Nothing, pTs.NombreCampo, ""), sender, ex.Message, ex, DevExpress.XtraEditors.DXErrorProvider.ErrorType.Critical)
            ' Marking the value invalid keeps the editor in its error state, and the rejected
            ' value is not accepted.
            e.IsValid = False
        End Try
    End Sub


End Class
