Imports bdGestionSeltefen
Imports System.Windows
Imports DevExpress.Xpf.Core
Imports DevExpress.Xpf.Grid
Imports DevExpress.Spreadsheet
Imports tsl5
Imports tsWPF
Imports PKICOAS

Partial Public Class ucPolizaSG
    Inherits tsWPF.tsUserControl

#Region "Validación"

    ''' <summary>
    ''' Runs on each editor validation and picks the rule by the NombreCampo of the control's
    ''' PropiedadesTS. Any exception thrown inside the Try, whether a plain Exception or a
    ''' TSException, becomes the error shown for that field and marks the value invalid.
    ''' ValorOriginalCambiado is only assigned in the CIF rule, where it passes a recalculated value
    ''' back to the caller.
    ''' </summary>
    Private Sub apCL_ValidarControl(sender As Object, e As DevExpress.Xpf.Editors.ValidationEventArgs, ByRef ErrorValidacion As tsWPF.ErrorValidacion, ByRef ValorOriginalCambiado As Object) Handles Me.ValidarControl
        ' Read through late binding on sender's parent, before the Try. When it is Nothing, no
        ' rule runs and no error is raised.
        Dim pl As PropiedadesTS = sender.parent.propiedadests
        Try

            If pl IsNot Nothing Then
                ' The previous error for this field is removed first, under the same "validando-"
                ' key the Catch uses, so a value that now passes leaves no stale error behind.
                ErroresValidacion.EliminaError("validando-" & pl.NombreCampo)
                Select Case pl.NombreCampo.ToLower
                    Case "telefonotomador1tmp", "telefonotomador2tmp"
                        If e.Value IsNot Nothing Then
                            Dim vtelefono = e.Value.ToString

                            ' Only lengths 9, 11 or 12 are accepted, and 12 requires a leading
                            ' "+". For example, "+34612345678" (12 chars) becomes 11 digits after
                            ' TrimStart, and "612345678" (9) passes as it is.
                            If vtelefono.Length <> 9 And vtelefono.Length <> 11 And vtelefono.Length <> 12 Then Throw New Exception("Nº de teléfono incorrecto")
                            If vtelefono.Length = 12 And vtelefono.StartsWith("+") = False Then Throw New Exception("Nº de teléfono incorrecto")
                            vtelefono = vtelefono.TrimStart("+"c)
                            Const sCaracteresPermitidos = "0123456789"
                            ' Each remaining character must be one of 0–9, so spaces, dashes or
                            ' letters reject the number.
                            For i = 0 To vtelefono.Length - 1
                                If sCaracteresPermitidos.Contains(vtelefono.Substring(i, 1)) = False Then Throw New Exception("Nº de teléfono incorrecto")
                            Next

                        End If

                    Case "ciftomadortmp"
                        If e.Value IsNot Nothing Then
                            ' Records whether a policyholder was already set before this change.
                            ' That decides below whether the EsTomador flag moves from the old
                            ' link to the new one.
                            Dim vHabiaTomador = tsl5.Extensiones.StringExtensions.NothingAVacio(ra.CifTomadorTmp) <> ""

                            ' The typed value goes through CalculoLetraCif, and the result can
                            ' differ from what was typed. That difference drives the prompts below
                            ' and ValorOriginalCambiado.
                            Dim vciftomadortmp = Tsl5.Utilidades.CalculoLetraCif(CStr(e.Value))
                            Dim vcorrectodocumentoidentidad = True
                            ' A CompruebaNif call that throws is treated the same as an incorrect
                            ' document.
                            Try
                                vcorrectodocumentoidentidad = ValidarDocumentoIdentidad.CompruebaNif(vciftomadortmp).EsCorrecto
                            Catch ex As Exception
                                vcorrectodocumentoidentidad = False
                            End Try

                            ' For an invalid or non-Spanish document, answering No rejects the
                            ' value. Answering Yes continues, and if the calculated value differs,
                            ' a second No keeps the typed value in upper case. A valid document
                            ' uses the calculated value with no prompt.
                            If vcorrectodocumentoidentidad = False Then
                                If DXMessageBox.Show("El Documento de Identidad es incorrecto o no es Español. ¿Desea Continuar?", "Validación", MessageBoxButton.YesNo) = MessageBoxResult.No Then

                                    Throw New TSException("El Documento de Identidad es incorrecto", "ERROR_SIMPLE.CIF_INCORRECTO", Nothing)
                                Else
                                    If vciftomadortmp <> e.Value Then
                                        If DXMessageBox.Show("Se ha calculado el dato introducido como " & vciftomadortmp & ". ¿Desea continuar con este dato calculado?", "Validación", MessageBoxButton.YesNo) = MessageBoxResult.No Then
                                            vciftomadortmp = e.Value.ToString.ToUpper
                                        End If
                                    End If
                                End If
                            End If

                            ' The old policyholder link loses EsTomador here. It is set again
                            ' below only if the new CIF matches one of this policy's links.
                            If vHabiaTomador Then
                                Dim vTomadorAnterior = ra.entidadespolizas.FirstOrDefault(Function(x) x.EsTomador)
                                If vTomadorAnterior IsNot Nothing Then vTomadorAnterior.EsTomador = False
                            End If

                            ' For a known entity, the temporary policyholder data is filled from
                            ' it. The IBAN comes from the policy with the latest FechaEfecto among
                            ' those linked to that entity with a non-empty IBAN that passes
                            ' IBANCorrecto, a check applied in memory after the first ToList.
                            Dim vEntidadTomador = bd.entidades.FirstOrDefault(Function(x) x.CIF = vciftomadortmp)
                            If vEntidadTomador IsNot Nothing Then
                                ra.RellenaDatosTmpTomador(vEntidadTomador)
                                Dim vIban = (From px In bd.entidadespolizas
                                             Where
                                                 px.idEntidad = vEntidadTomador.idEntidad AndAlso
                                                 px.polizassg.IBAN IsNot Nothing AndAlso
                                                 px.polizassg.IBAN <> ""
                                             Select
                                                 px.polizassg).ToList.Where(Function(ibanx) tsl5.Bancos.Genericas.IBANCorrecto(ibanx.IBAN)).ToList.OrderByDescending(Function(x) x.FechaEfecto).FirstOrDefault
                                ' The entity's own IBAN is the fallback, used only when the policy
                                ' has no IBAN yet and that one is valid. Whenever an IBAN is set,
                                ' the payment type becomes the TIPP.BA enumeration, and First
                                ' throws if that code is missing.
                                If vIban Is Nothing Then
                                    If tsl5.Extensiones.StringExtensions.NothingAVacio(vEntidadTomador.IBAN) <> "" And tsl5.Extensiones.StringExtensions.NothingAVacio(ra.IBAN) = "" Then
                                        If tsl5.Bancos.Genericas.IBANCorrecto(vEntidadTomador.IBAN) Then
                                            ra.IBAN = vEntidadTomador.IBAN
                                            ra.idTipoPago = bd.enumeraciones.First(Function(x) x.Codigo = "TIPP.BA").idEnumeracion
                                        End If
                                    End If
                                Else
                                    ra.IBAN = vIban.IBAN
                                    ra.idTipoPago = bd.enumeraciones.First(Function(x) x.Codigo = "TIPP.BA").idEnumeracion
                                End If
                            Else
                                ' For an unknown CIF, the temporary data is cleared and the CIF is
                                ' kept. Only in this branch is a recalculated value returned
                                ' through ValorOriginalCambiado, so the editor shows it instead of
                                ' the typed text.
                                ra.VaciaDatosTmpTomador()
                                If vciftomadortmp <> e.Value Then
                                    ValorOriginalCambiado = vciftomadortmp
                                End If

                                ra.CifTomadorTmp = vciftomadortmp
                            End If

                            ' The insured grid is rebuilt without the policyholder, matching the
                            ' list EstableceDCPrincipal loads.
                            If vHabiaTomador Then
                                Dim vTomador = ra.entidadespolizas.FirstOrDefault(Function(x) x.CIF = vciftomadortmp)
                                If vTomador IsNot Nothing Then vTomador.EsTomador = True
                                gcAsegurados.ItemsSource = ra.entidadespolizas.Where(Function(x) x.EsTomador = False).ToList
                            End If
                            ' Runs for every non-empty CIF change, whatever branch was taken.
                            EstableceAlerta()

                        End If

                    Case "numeropoliza"
                        ' The uniqueness check applies only while creating. It needs the company
                        ' chosen first, because NumeroPoliza plus idCompania must not already
                        ' exist in polizassg.
                        If Estado = tsWPF.Comun.EstadosAplicacion.Nuevo Then
                            If e.Value IsNot Nothing AndAlso e.Value.ToString <> "" Then
                                Dim vNumeroPoliza = CStr(e.Value)
                                If ra.idCompania_Nulable.HasValue = False Then Throw New TSException("Introduzca primero la compañia", "ERROR_SIMPLE.INTRODUZCA_ANTES_CIA", Nothing)
                                If bd.polizassg.Any(Function(x) x.NumeroPoliza = vNumeroPoliza And x.idCompania = ra.idCompania) Then Throw New TSException("Ya existe una póliza con ese número", "ERROR_SIMPLE.POLIZA EXISTENTE", Nothing)
                            End If
                        End If
                    Case "fechaenviocompania"

                        ' Clearing the date is checked against the stored row, read through a
                        ' separate context from NuevoContexto rather than the edited ra. Once
                        ' saved with a date, the date cannot be removed. Unsaved policies
                        ' (idPoliza 0) skip the check.
                        If e.Value Is Nothing Then
                            If ra Is Nothing = False Then
                                If ra.idPoliza > 0 Then
                                    Dim doc = gestionseltefenEntities.NuevoContexto(False, False, True, Nothing, True, Nothing)
                                    Dim vPolizaTMP = doc.polizassg.First(Function(x) x.idPoliza = ra.idPoliza)
                                    If vPolizaTMP.FechaEnvioCompania.HasValue Then Throw New Exception("La fecha de envío a cía no se puede quitar")
                                End If
                            End If
                        End If

                    Case "codigopostaltomadortmp"
                        If e.Value IsNot Nothing Then
                            If e.Value.ToString <> "" Then
                                ' An unchanged postal code needs no lookup. Exit Select leaves the
                                ' field Select, so the dialogs below do not reopen.
                                If e.Value.ToString = ra.CodigoPostalTomadorTmp Then
                                    Exit Select
                                End If

                                Dim stCodigoPostal = e.Value.ToString
                                ' Exactly five characters are required, and the first two must be
                                ' an existing province code; for example, "28001" checks "28".
                                If stCodigoPostal.Length <> 5 Then
                                    Throw New TSException("El código postal no es correcto", "ERROR_SIMPLE.CODIGOPOSTAL_INCORRECTO", Nothing)
                                End If

                                Dim stCodigoProvincia = stCodigoPostal.Substring(0, 2)
                                If bd.provincias.Any(Function(x) x.CodigoProvincia = stCodigoProvincia) = False Then Throw New TSException("El código postal no es correcto", "ERROR_SIMPLE.CODIGOPOSTAL_INCORRECTO", Nothing)
                                ' The number of rows for this code chooses the path. With 0 rows,
                                ' a dialog adds the code, which is then read back through bd, so
                                ' First needs it visible there. With 1 row, it is used directly.
                                ' With more, dxwMunicipios lets the user choose the municipality.
                                ' A dialog closed without confirming rejects the code.
                                Select Case bd.codigospostales.Where(Function(x) x.CodigoPostal = stCodigoPostal).Count

                                    Case 0
                                        Dim vListaMunicipios = New dxwAgregarNuevoCodigoPostal(stCodigoPostal)
                                        If vListaMunicipios.ShowDialog Then
                                            Dim vCodigoPostal = bd.codigospostales.First(Function(x) x.CodigoPostal = stCodigoPostal)
                                            ra.CodigoPoblacionTomadorTmp = vCodigoPostal.CodigoMunicipio
                                            ra.PoblacionTomadorTmp = vCodigoPostal.municipios.Nombre
                                            ra.ProvinciaTomadorTmp = vCodigoPostal.municipios.provincias.Nombre
                                            ra.RefrescaDatosTomadorTMP()
                                        Else
                                            Throw New TSException("El código postal no es correcto", "ERROR_SIMPLE.CODIGOPOSTAL_CONTRARIO_INCORRECTO", Nothing)
                                        End If
                                    Case 1
                                        Dim vCodigoPostal = bd.codigospostales.First(Function(x) x.CodigoPostal = stCodigoPostal)
                                        ra.CodigoPoblacionTomadorTmp = vCodigoPostal.CodigoMunicipio
                                        ra.PoblacionTomadorTmp = vCodigoPostal.municipios.Nombre
                                        ra.ProvinciaTomadorTmp = vCodigoPostal.municipios.provincias.Nombre
                                        ra.RefrescaDatosTomadorTMP()
                                    Case Else
                                        Dim vListaMunicipios = New dxwMunicipios(bd, stCodigoPostal)
                                        If vListaMunicipios.ShowDialog Then
                                            ra.CodigoPoblacionTomadorTmp = vListaMunicipios.CodigoMunicipio
                                            Dim vLugarTomador = bd.municipios.First(Function(x) x.CodigoMunicipio = ra.CodigoPoblacionTomadorTmp)
                                            ra.PoblacionTomadorTmp = vLugarTomador.Nombre
                                            ra.ProvinciaTomadorTmp = vLugarTomador.provincias.Nombre
                                            ra.RefrescaDatosTomadorTMP()

                                        Else
                                            Throw New TSException("El código postal del tomador no es correcto", "ERROR_SIMPLE.CODIGOPOSTAL_INCORRECTO", Nothing)
                                        End If
                                End Select

                            End If
                        End If
                    ' An empty IBAN is allowed; only a non-empty value must pass IBANCorrecto.
                    Case "iban"
                        If e.Value IsNot Nothing Then
                            If e.Value.ToString <> "" Then
                                If Tsl5.Bancos.Genericas.IBANCorrecto(e.Value.ToString) = False Then Throw New Exception("IBAN Incorrecto")

                            End If
                        End If
                    ' An empty email is allowed; only a non-empty value must pass EsEmailValido.
                    Case "emailtomadortmp"
                        If e.Value IsNot Nothing Then
                            If e.Value.ToString <> "" Then
                                If tsl5.Extensiones.StringExtensions.EsEmailValido(e.Value.ToString) = False Then Throw New Exception("El email es incorrecto")

                            End If
                        End If

                End Select
            End If

        Catch ex As Exception

            ' The exception message becomes a Critical error under the same key EliminaError
            ' removes, so the next validation of this field clears it.
            ErrorValidacion = New tsWPF.ErrorValidacion("validando-" & If(pl IsNot Nothing, pl.NombreCampo, ""), sender,
                                                        ex.Message, ex, DevExpress.XtraEditors.DXErrorProvider.ErrorType.Critical)
            e.IsValid = False
        End Try


    End Sub
#End Region
End Class
