' Checks a policy record (`ra`) before it is saved and, if every check passes, copies the
' policyholder's data into the tracked entities and prepares documents and dates. The
' `AntesGuardar` handler runs all the validations first. Each one adds a keyed message to one
' `Hashtable`, and a non-empty table is handed back through the ByRef `MensajesError` together
' with `Cancelar = True`. Reads use the main context `bd` plus a short-lived second context that
' is disposed in `Finally`. Changes happen only when no message was collected and
' `GuardadoIniciado` is still False, and that flag is then set. Several steps ask the user a
' yes/no question that can add an error or skip a change.
Imports System.Data.EntityClient
Imports DevExpress.Xpf.Bars
Imports tsl5
Imports tsl5.Extensiones
Imports tsWPF
Imports tsWPF.Comun
Imports System.Windows
Imports System.Data.SqlClient
Imports bdGestionSeltefen
Imports DevExpress.Xpf.Core
Imports DevExpress.Spreadsheet
Imports DevExpress.Utils.Menu
Imports DevExpress.Office
Imports System.Data.Objects
Imports System.Data.Objects.SqlClient
Imports System.Runtime.CompilerServices
Imports DevExpress.Xpf.Spreadsheet
Imports DevExpress.Xpf.Grid
Imports DevExpress.Office.Utils
Imports System.Data.SqlTypes
Imports System.Linq.Dynamic
Imports EAcceso = tsl5.tcl.EnumSeguridad.EAcceso
Imports ProcesosEIAC_V5
Imports ProcesosEIAC_V6
Imports System.Data.Objects.DataClasses
Imports System.Windows.Media.Animation


Partial Public Class ucPolizaSG
    Inherits tsWPF.tsUserControl

    ''' <summary>
    ''' `Cancelar` and `MensajesError` are ByRef, so the values set here reach the code that raised
    ''' `AntesGuardar`. `OpcionGuardado` is compared only with 0, which gates the supplement and
    ''' mandate prompts further down.
    ''' </summary>
    Private Sub apCL_AntesGuardar(sender As Object, e As DevExpress.Xpf.Bars.ItemClickEventArgs, ByRef Cancelar As Boolean, ByRef MensajesError As System.Collections.Hashtable, OpcionGuardado As Integer) Handles Me.AntesGuardar

        ' Declared outside the `Try` so the `Finally` block can dispose the temporary context even
        ' when an exception is thrown before or after it is created.
        Dim ctxTmp As IDisposable = Nothing
        Try
            ' The number is trimmed first, so the duplicate search and the stored value both use
            ' the trimmed form. For example, " 123 " becomes "123".
            If Not String.IsNullOrEmpty(ra.NumeroPoliza) AndAlso ra.NumeroPoliza <> ra.NumeroPoliza.Trim Then ra.NumeroPoliza = ra.NumeroPoliza.Trim

            ' Collects the validation messages. `Hashtable.Add` throws on a repeated key, so a key
            ' may be added only once per run.
            Dim hs As New Hashtable

            Dim dr As bdGestionSeltefen.entidades = Nothing
            Dim rap As bdGestionSeltefen.entidadespolizas = Nothing
            Dim dir As bdGestionSeltefen.direcciones = Nothing

            ' `bnd` marks a new policy link and `bnd2` a new entity. Both new objects are only
            ' attached to the context in the save block, after validation has passed.
            Dim bnd As Boolean = False
            Dim bnd2 As Boolean = False
            Dim bnd3 As Boolean = False


            Dim bEsNuevo As Boolean = False
            Dim bEsNuevoIdPoliza As Boolean = False
            Dim bEstaCancelando As Boolean = True
            ' A separate context from `bd`. It is used to read the stored duplicate, driver and
            ' policyholder rows, and `ctxTmp` keeps it for disposal.
            Dim dbTmp = bdGestionSeltefen.gestionseltefenEntities.NuevoContexto(bEsNuevo, bEsNuevoIdPoliza, bEstaCancelando, Nothing, True, Nothing)
            ctxTmp = dbTmp
            ' Looks for another policy with the same number, company and supplement. Its id is
            ' quoted in the message so the user can find it.
            Dim DupPolizaSGTmp = (From x In dbTmp.polizassg Where x.idPoliza <> ra.idPoliza And x.NumeroPoliza = ra.NumeroPoliza And x.idCompania = ra.idCompania And x.NumeroSuplemento = ra.NumeroSuplemento And x.idPoliza <> ra.idPoliza).FirstOrDefault
            If DupPolizaSGTmp IsNot Nothing Then
                hs.Add("Almacenar-PolizaExistente", "El nº de póliza, suplemento y compañia ya existe. (Nº propuesta " + DupPolizaSGTmp.idPoliza.ToString + ")")
            End If
            ' `First` throws if the branch (ramo) is missing. The `Catch` block then turns that
            ' into an "Almacenar-Varios" message and cancels the save.
            Dim ramo = (From x In bd.ramos Where x.idRamo = ra.idRamo).First
            If Not ramo.comisionescompanias.Any(Function(x) x.idCompania = ra.idCompania) Then
                hs.Add("Almacenar-ComisionRamo", "La compañía no tiene especificada comisión para este ramo")
            End If
            ' The "FAMRAM.AU" family code turns on the plate and driver checks below.
            Dim EsFamAuto As Boolean = ramo.enumeraciones.Codigo = "FAMRAM.AU"

            ' The plate is required only when the policy is being created. Edits of existing auto
            ' policies skip this check.
            If Estado = EstadosAplicacion.Nuevo And EsFamAuto Then
                If tsl5.Extensiones.StringExtensions.NothingAVacio(ra.Matricula) = "" Then
                    hs.Add("Almacenar-MatriculaObligatoria", "La matrícula es obligatoria para la famila Auto")
                End If
            End If

            If EsFamAuto Then
                ' If the policyholder is the usual driver, the policyholder's own dates are
                ' checked. Otherwise the linked driver's stored dates are checked.
                If ra.TomadorEsConductorHabitualTmp Then
                    If Not ra.FechaNacimientoTomadorTmp.HasValue Or Not ra.FechaCarnetTomadorTmp.HasValue Then
                        hs.Add("Almacenar-FechaNacimientoYCarnetObligatoria", "La fecha de nacimiento y de carnet es obligatoria para la famila Auto")
                    Else
                        ' Branch code "1-3" lowers the minimum age to 15, and every other branch
                        ' uses 18. The test `Now.AddYears(-18) < birth date` is true when the
                        ' birth date is less than 18 years before now, so someone who turns 18
                        ' tomorrow is rejected.
                        If ramo.Codigo = "1-3" Then
                            If Now.AddYears(-15) < ra.FechaNacimientoTomadorTmp Then hs.Add("Almacenar-FechaNacimientoconductorinvalida", "La fecha de nacimiento del conductor es menor a 15 años")
                        Else
                            If Now.AddYears(-18) < ra.FechaNacimientoTomadorTmp Then hs.Add("Almacenar-FechaNacimientoconductorinvalida", "La fecha de nacimiento del conductor es menor a 18 años")
                        End If

                        If ra.FechaCarnetTomadorTmp > Now Then hs.Add("Almacenar-FechaCarnetinvalida", "La fecha de carnet del conductor es inválida")
                    End If
                ElseIf ra.Conductor Is Nothing Then
                    ' The same key is used here and at the other driver-missing branches, but
                    ' those branches exclude each other, so `Add` never sees the key twice.
                    hs.Add("Almacenar-FechaNacimientoYCarnetObligatoria", "El conductor es obligatorio para la famila Auto")
                Else
                    ' Re-reads the driver from the temporary context, so the checks use the dates
                    ' held in the database rather than the in-memory object.
                    Dim Conductor = (From x In dbTmp.entidades Where x.idEntidad = ra.Conductor.idEntidad).FirstOrDefault
                    If Conductor Is Nothing Then
                        hs.Add("Almacenar-FechaNacimientoYCarnetObligatoria", "El conductor es obligatorio para la famila Auto")
                    Else
                        If Not Conductor.FechaNacimiento.HasValue Or Not Conductor.FechaExpedicionCarnet.HasValue Then
                            hs.Add("Almacenar-FechaNacimientoYCarnetObligatoria", "La fecha de nacimiento y de carnet es obligatoria para la famila Auto")
                        Else
                            If ramo.Codigo = "1-3" Then
                                If Now.AddYears(-15) < Conductor.FechaNacimiento Then hs.Add("Almacenar-FechaNacimientoconductorinvalida", "La fecha de nacimiento del conductor es menor a 15 años")
                            Else
                                If Now.AddYears(-18) < Conductor.FechaNacimiento Then hs.Add("Almacenar-FechaNacimientoconductorinvalida", "La fecha de nacimiento del conductor es menor a 18 años")
                            End If

                            If Conductor.FechaExpedicionCarnet > Now Then hs.Add("Almacenar-FechaCarnetinvalida", "La fecha de carnet del conductor es inválida")
                        End If
                    End If
                End If
            End If

            ' A new supplement (number above 0) needs a description. The check at the supplement-0
            ' case below enforces the opposite.
            If Estado = EstadosAplicacion.Nuevo And ra.NumeroSuplemento > 0 And tsl5.Extensiones.StringExtensions.NothingAVacio(ra.DescripcionSuplemento) = "" Then
                hs.Add("Almacenar-DescrupcionSumplementoObligatorio", "La descripción del suplemento es obligatoria")
            End If


            ' Every link first loses its policyholder flag. Then the link whose entity has the
            ' policyholder CIF is found, or created, and flagged, so only that link carries the
            ' role.
            For Each entidadPoliza In ra.entidadespolizas.Where(Function(x) x.EsTomador).ToList
                entidadPoliza.EsTomador = False
            Next
            ' The link is searched among this policy's links by CIF. The entity is searched in
            ' `bd` by the same CIF, so an existing person is reused instead of duplicated.
            rap = ra.entidadespolizas.FirstOrDefault(Function(x) x.entidades.CIF = ra.CifTomadorTmp)
            dr = bd.entidades.FirstOrDefault(Function(x) x.CIF = ra.CifTomadorTmp)

            If dr Is Nothing Then
                dr = New bdGestionSeltefen.entidades
                bnd2 = True
            End If

            If rap Is Nothing Then
                rap = New bdGestionSeltefen.entidadespolizas
                bnd = True
            End If

            ' A newly created link is not yet in `ra.entidadespolizas`. It is added only in the
            ' save block, so the count below sees just the links already attached.
            rap.EsTomador = True

            ' Once receipts exist, the policy number cannot be cleared.
            If ra.recibos.Count > 0 AndAlso tsl5.Extensiones.StringExtensions.NothingAVacio(ra.NumeroPoliza) = "" Then
                hs.Add("Almacenar-NumeroPolizaObligatorio", "No se puede eliminar el nº de póliza si ya tiene recibos")
            End If
            If ra.entidadespolizas.AsEnumerable.Count(Function(x) x.EsTomador) > 1 Then
                hs.Add("Almacenar-EsTomadorErroneo", "La póliza debe contener un solo Tomador")
            Else
                ' An invalid CIF is only a warning. Answering No makes it an error. Answering Yes
                ' still forbids bank payment ("TIPP.BA") for such a policyholder.
                Dim cif As tsl5.ValidarDocumentoIdentidad = tsl5.ValidarDocumentoIdentidad.CompruebaNif(ra.CifTomadorTmp)
                If Not cif.EsCorrecto Then
                    If DXMessageBox.Show("Atención, el CIF del tomador es erróneo o no es Español. ¿Desea Continuar?", "Atención", MessageBoxButton.YesNo) = MessageBoxResult.No Then
                        hs.Add("Almacenar-EsCIFTomadorErroneo", "El CIF del tomador es erróneo")
                    Else
                        If ra.idTipoPago = (From x In bd.enumeraciones Where x.Codigo = "TIPP.BA").First.idEnumeracion Then
                            hs.Add("Almacenar-TipoPagoNoPermitido", "No está permitido el tipo de bago por banco a de tomadores extranjeros.")
                        End If
                    End If
                End If
            End If

            ' Counts payers other than the policyholder, plus 1 if the policyholder is a payer.
            ' For example, one other insured payer and the policyholder box ticked gives 1 + 1 =
            ' 2, which is rejected.
            If ra.entidadespolizas.AsEnumerable.Count(Function(x) x.EsPagador AndAlso Not x.EsTomador) + If(ra.TomadorEsPagadorTmp, 1, 0) > 1 Then
                hs.Add("Almacenar-EspagadorErroneo", "Solo puede haber un asegurado que sea pagador")
            End If

            ' Same counting rule as for payers, applied to the usual driver.
            If ra.entidadespolizas.AsEnumerable.Count(Function(x) x.EsConductorHabitual AndAlso Not x.EsTomador) + If(ra.TomadorEsConductorHabitualTmp, 1, 0) > 1 Then
                hs.Add("Almacenar-EsConductorHabitualErroneo", "Solo puede haber un asegurado que sea conductor habitual")
            End If

            If ra.NumeroSuplemento = 0 AndAlso tsl5.Extensiones.StringExtensions.NothingAVacio(ra.DescripcionSuplemento) <> "" Then
                hs.Add("Almacenar-DescripcionSuplemento", "La descripción del suplemento solo se debe rellenar si hay suplemento.")
            End If
            ' A new base policy (supplement 0) takes the highest NumeroDirectorio plus one, e.g.
            ' 1200 gives 1201, the first policy 1. Supplements keep the value they already have.
            If ra.NumeroSuplemento = 0 And Estado = EstadosAplicacion.Nuevo Then
                ra.NumeroDirectorio = If(bd.polizassg.OrderByDescending(Function(x) x.NumeroDirectorio).FirstOrDefault?.NumeroDirectorio, 0) + 1
            End If

            ' Rejects IBANs that end in either of two fixed account suffixes.
            If tsl5.Extensiones.StringExtensions.NothingAVacio(ra.IBAN).EndsWith("318708121095010623") Or
                tsl5.Extensiones.StringExtensions.NothingAVacio(ra.IBAN).EndsWith("318708041094664628") Then
                hs.Add("Almacenar-IBANSELTEFEN", "IBAN de seltefen no utilizable como cuenta de pago")
            End If

            ' The cancellation cause and the cancellation date must be both set or both empty. A
            ' cause without a date fails, and so does a date without a cause.
            If (ra.idCausaBaja.HasValue And ra.FechaBaja Is Nothing) Or (ra.idCausaBaja Is Nothing And ra.FechaBaja IsNot Nothing) Then
                hs.Add("Almacenar-CausaBajaFechaBaja", "Si tiene una causa de baja debe tener una fecha de baja y viceversa.")
            End If

            ' Here `ValorAlfabeticoLargo` of the payment type holds company codes separated by
            ' ";". Wrapping both sides in ";" makes only whole codes match: ";AB;CD;" contains
            ' ";CD;" but not ";C;".
            If Not ra.idTipoPago Is Nothing AndAlso Not ra.companias Is Nothing Then
                Dim TipoPago = (From x In bd.enumeraciones Where x.idEnumeracion = ra.idTipoPago).First

                If (";" + TipoPago.ValorAlfabeticoLargo + ";").Contains(";" + ra.companias.Codigo + ";") Then
                    hs.Add("Almacenar-TipoPagoNoAdmitidoCIA", "Esta compañía no admite el tipo de pago " + TipoPago.Descripcion)
                End If
            End If

            Dim TipoPagoB = (From x In bd.enumeraciones Where x.Codigo = "TIPP.BA").First.idEnumeracion


            If (ra.idTipoPago = TipoPagoB Or Nothing) Then
                If tsl5.Extensiones.StringExtensions.NothingAVacio(ra.IBAN) = "" Then
                    hs.Add("Almacenar-IBAN", "IBAN Obligatorio con tipo de pago bancario.")
                End If
            End If

            ' Only the date parts are compared, so a later time on the same day passes and equal
            ' dates are allowed.
            If ra.FechaEfecto.Date > ra.FechaVencimiento.Date Then
                hs.Add("Almacenar-FechaEfecto", "La fecha de efecto no puede ser mayor que la de vencimiento.")
            End If

            ' The policyholder's first phone is required only for new policies.
            If Estado = EstadosAplicacion.Nuevo And tsl5.Extensiones.StringExtensions.NothingAVacio(ra.TelefonoTomador1Tmp) = "" Then
                hs.Add("Almacenar-Telefono1Tomador", "El teléfono del tomador es obligatorio")
            End If

            ' Personal payment ("TIPP.PE") requires the stored policyholder to be VIP and to have
            ' a ledger account. A policyholder not found in the temporary context also fails.
            If ra.idTipoPago = (From x In bd.enumeraciones Where x.Codigo = "TIPP.PE").First.idEnumeracion Then
                Dim EntTomador = dbTmp.entidades.FirstOrDefault(Function(x) x.idEntidad = ra.Tomador.idEntidad)
                If EntTomador Is Nothing OrElse (Not EntTomador.VIP Or tsl5.Extensiones.StringExtensions.NothingAVacio(EntTomador.CuentaContable) = "") Then
                    hs.Add("Almacenar-TieneQueSerVip", "Para poder utilizar el tipo de pago personal, el tomador debe ser VIP y tener cuenta contable")
                End If
            End If

            ' The same `ValorAlfabeticoLargo` field is read here as a comma-separated list of
            ' branch codes that may not use this payment type.
            If ra.idTipoPago IsNot Nothing Then
                Dim listaRamosNoPermitidos As String = (From x In bd.enumeraciones Where x.idEnumeracion = ra.idTipoPago.Value).First.ValorAlfabeticoLargo
                Dim ramosNoPermitidos As String() = tsl5.Extensiones.StringExtensions.NothingAVacio(listaRamosNoPermitidos).Split(",")
                If ramosNoPermitidos.Contains(ramo.Codigo) Then
                    Dim NoPermitido As Boolean = True
                    ' Only superusers may override the branch restriction, by answering Yes. For
                    ' everyone else `NoPermitido` stays True.
                    If Me.ModoSuperUsuario Then NoPermitido = DXMessageBox.Show("El tipo de pago seleccionado no está permitido para este ramo. ¿Desea continuar de todos modos?", "Atención", MessageBoxButton.YesNo) = MessageBoxResult.No
                    ' The key check avoids a second `Add` of the same key, which may already have
                    ' been added by the foreign-CIF bank-payment rule above.
                    If NoPermitido AndAlso Not hs.ContainsKey("Almacenar-TipoPagoNoPermitido") Then
                        hs.Add("Almacenar-TipoPagoNoPermitido", "El tipo de pago seleccionado no está permitido para este ramo")
                    End If
                End If
            End If

            ' The plate clash is checked only for a policy that is still live: no cancellation
            ' date and not yet expired.
            If tsl5.Extensiones.StringExtensions.NothingAVacio(ra.Matricula) <> "" Then
                If ra.FechaBaja Is Nothing AndAlso ra.FechaVencimiento >= Today Then
                    Dim bndmat As Boolean
                    ' Other live policies in the same branch with the same plate count only if
                    ' they were accepted or have a number. `ToList` loads them first, so the
                    ' date-overlap helper runs on the loaded rows rather than inside the query.
                    bndmat = bd.polizassg.Where(Function(x) x.idPoliza <> ra.idPoliza AndAlso x.Matricula = ra.Matricula AndAlso x.FechaBaja Is Nothing AndAlso x.idRamo = ra.idRamo AndAlso (x.FechaAceptacionPresupuesto.HasValue OrElse x.NumeroPoliza IsNot Nothing)).ToList.Any(Function(x) tsl5.Utilidades.IntervalosFechasCoincidentes(ra.FechaEfecto, ra.FechaVencimiento, x.FechaEfecto, x.FechaVencimiento, False))
                    If bndmat Then
                        ' The user may keep an overlapping plate by answering Yes. The message
                        ' says the older policy then has to be cancelled.
                        If DXMessageBox.Show("Atención, Ya existe una póliza con el mismo nº de matricula en vigor. Si continúa se debe dar de baja la anterior póliza. ¿Desea Continuar?", "Atención", MessageBoxButton.YesNo) = MessageBoxResult.No Then
                            hs.Add("Almacenar-MatriculaExistente", "Ya existe una póliza con el mismo nº de matricula en vigor.")
                            MensajesError = hs
                        End If
                    End If
                End If
            End If

            ' Any collected message cancels the save. The changes below run only when the table is
            ' empty.
            If hs.Count > 0 Then
                MensajesError = hs
                Cancelar = True
            Else
                ' Guards the changes and dialogs so they run once. After the first run without
                ' errors the flag is set, and later runs skip this block.
                If Not Me.GuardadoIniciado Then
                    If ra.RechazoSuplemento Then
                        ' Lists all supplements of this number and company, newest first. Index 0
                        ' is the newest and index 1 the one before it.
                        Dim ListaPol = bd.polizassg.Where(Function(x) x.NumeroPoliza = ra.NumeroPoliza AndAlso x.idCompania = ra.idCompania).OrderByDescending(Function(x) x.NumeroSuplemento).ToList
                        If ListaPol.Count > 1 Then
                            Dim LugarBajaSuplemento = (From x In bd.enumeraciones Where x.Codigo = "CABA.SUPL").First.idEnumeracion

                            ' Offers to restore the previous supplement only if this policy is the
                            ' newest one and the previous one was cancelled with cause
                            ' "CABA.SUPL".
                            If ListaPol.First.idPoliza = ra.idPoliza AndAlso
                                ListaPol(1).idCausaBaja IsNot Nothing AndAlso
                                ListaPol(1).idCausaBaja = LugarBajaSuplemento Then

                                If DXMessageBox.Show("Al haber sido rechazado el suplemento, ¿desea quitar la baja por suplemento a la póliza anterior?", "Atención", MessageBoxButton.YesNo) = MessageBoxResult.Yes Then
                                    ListaPol(1).idCausaBaja = Nothing
                                    ListaPol(1).FechaBaja = Nothing
                                End If
                            End If
                        End If
                    End If

                    ' New objects created during validation are attached only now, after every
                    ' check has passed.
                    If bnd2 Then bd.entidades.AddObject(dr)
                    If bnd Then ra.entidadespolizas.Add(rap)
                    If bnd3 Then bd.direcciones.AddObject(dir)

                    ' The entity is linked to the link object before its fields are filled. The
                    ' `With` block then copies the policyholder's fields onto it.
                    rap.entidades = dr
                    With dr
                        .CIF = ra.CifTomadorTmp
                        ' `OrElse` tests for an empty CIF before `Substring` runs, so
                        ' `Substring(0, 1)` never sees an empty string. If the CIF is empty or
                        ' starts with a digit or X, the name is split at the comma.
                        If dr.CIF Is Nothing OrElse dr.CIF = "" OrElse "1234567890X".Contains(dr.CIF.Substring(0, 1).ToUpper) Then
                            ' Example: "García López, Ana" gives surnames "García López" and name
                            ' " Ana", with the leading space kept. Without a comma the surnames
                            ' are empty and the name is the whole text.
                            .Apellidos = If(ra.RazonSocialTomadorTmp.Contains(","), ra.RazonSocialTomadorTmp.Split(",")(0), "")
                            .Nombre = If(ra.RazonSocialTomadorTmp.Contains(","), ra.RazonSocialTomadorTmp.Split(",")(1), ra.RazonSocialTomadorTmp)
                            .RazonSocial = ra.RazonSocialTomadorTmp
                        Else
                            .Nombre = ra.RazonSocialTomadorTmp
                            .Apellidos = ""
                            .RazonSocial = .Nombre
                        End If

                        .Telefono1 = ra.TelefonoTomador1Tmp
                        .Telefono2 = ra.TelefonoTomador2Tmp
                        .Email = ra.EmailTomadorTmp
                        .idSexo = ra.idSexoTomadorTmp
                        .FechaNacimiento = ra.FechaNacimientoTomadorTmp
                        .FechaExpedicionCarnet = ra.FechaCarnetTomadorTmp

                        ' A blank IBAN on the policy leaves the entity's IBAN as it was, instead
                        ' of erasing it.
                        If tsl5.Extensiones.StringExtensions.NothingAVacio(ra.IBAN) <> "" Then .IBAN = ra.IBAN
                    End With

                    ' Reuses the entity's existing address or creates one, so the policyholder
                    ' always ends with exactly one address object.
                    If dr.direcciones1 Is Nothing Then
                        dir = New bdGestionSeltefen.direcciones
                        dr.direcciones1 = dir
                        bnd3 = True
                    Else
                        dir = dr.direcciones1
                    End If

                    With dir
                        .Direccion = ra.DomicilioTomadorTmp
                        .CodigoPostal = ra.CodigoPostalTomadorTmp
                        .CodigoMunicipio = ra.CodigoPoblacionTomadorTmp

                    End With

                    ' The link stores the policyholder's roles and contact details for this
                    ' policy, separately from the entity record.
                    With rap
                        .EsConductorHabitual = ra.TomadorEsConductorHabitualTmp
                        .EsConductorOcasional = ra.TomadorEsConductorOcasionalTmp
                        .EsPagador = ra.TomadorEsPagadorTmp
                        .EsPropietario = ra.TomadorEsPropietarioTmp


                        .Telefono1 = ra.TelefonoTomador1Tmp
                        .Telefono2 = ra.TelefonoTomador2Tmp

                        .Email = ra.EmailTomadorTmp

                        .direcciones = dir
                    End With

                    If Not DupPolizaSGTmp Is Nothing Then
                        If DupPolizaSGTmp.NumeroPoliza <> ra.NumeroPoliza Then
                            Dim listapol = bd.polizassg.Where(Function(x) x.NumeroPoliza = DupPolizaSGTmp.NumeroPoliza And x.idCompania = ra.idCompania And x.idPoliza <> ra.idPoliza).ToList
                            For Each pol In listapol
                                pol.NumeroPoliza = ra.NumeroPoliza
                            Next
                        End If
                    End If

                    Dim polizaModificada As Boolean

                    ' Pending changes are found through the `ObjectStateManager`. The rule is
                    ' either a modified "polizassg" entry or any added, deleted or modified entry
                    ' in another set.
                    polizaModificada = (From x In bd.ObjectStateManager.GetObjectStateEntries(EntityState.Modified) Where x.EntitySet.Name.ToLower = "polizassg").Count > 0

                    ' The state flags are combined with `Or`, so one query returns all three kinds
                    ' of entries outside the policy set.
                    If polizaModificada Or (From x In bd.ObjectStateManager.GetObjectStateEntries(EntityState.Deleted Or EntityState.Added Or EntityState.Modified) Where x.EntitySet.Name.ToLower <> "polizassg").Count > 0 Then
                        ' The modification time comes from `AhoraMysql(bd)`. This stamp is set
                        ' after the change check, so it does not cause its own detection.
                        ra.FechaModificacion = tsl5.bbdd.AhoraMysql(bd)
                        ' A policy with no user gets the current session user from
                        ' `bdGestionSeltefen.Utilidades.dsc.idUsuario`.
                        If ra.usuarios Is Nothing Then ra.usuarios = bd.usuarios.First(Function(x) x.idUsuario = bdGestionSeltefen.Utilidades.dsc.idUsuario)
                    End If

                    If Estado = EstadosAplicacion.Nuevo Then
                        ' A new supplement generates its document requests directly, with no
                        ' selection (`Nothing`). A new base policy lets the user pick them first.
                        If ra.NumeroSuplemento > 0 Then
                            bdGestionSeltefen.documentospolizassg.GeneraDocumentosASolicitar(bd, ra, Nothing)
                        Else
                            Dim dxwDocumentos As New dxwDocsASolicitar(bd, ra.idRamo)
                            Dim bAccept = dxwDocumentos.ShowDialog
                            ' Documents are generated from the selection `ldSel` only if the
                            ' dialog was accepted. Closing it otherwise creates no requests.
                            If bAccept Then bdGestionSeltefen.documentospolizassg.GeneraDocumentosASolicitar(bd, ra, dxwDocumentos.ldSel)
                        End If
                    End If

                    ' `AndAlso` makes the question appear only when every earlier condition holds.
                    ' Pending documents are those with neither a check date nor a file.
                    If OpcionGuardado = 0 AndAlso ra.NumeroSuplemento > 0 AndAlso
                        ra.FechaDocumentosSuplementoRevisado Is Nothing AndAlso
                        ra.documentospolizassg.Any(Function(x) x.FechaComprobacion Is Nothing AndAlso x.idFichero Is Nothing) AndAlso
                        DXMessageBox.Show("El suplemento tiene documentanción pendiente de entregar ¿Desea solicitar al agente dichos documentos?",
                                          "Atención", MessageBoxButton.YesNo) = MessageBoxResult.Yes Then
                        ra.FechaDocumentosSuplementoRevisado = tsl5.bbdd.AhoraMysql(bd)
                    End If

                    ' Repeats the restore offer for the supplement whose number is one below this
                    ' one, again only if its cause is "CABA.SUPL". This check applies only when
                    ' `OpcionGuardado` is 0.
                    If OpcionGuardado = 0 AndAlso ra.NumeroSuplemento > 0 And ra.RechazoSuplemento Then
                        Dim LugarBajaSuplemento = (From x In bd.enumeraciones Where x.Codigo = "CABA.SUPL").First.idEnumeracion
                        Dim SuplementoAnterior = bd.polizassg.Where(Function(x) x.NumeroPoliza = ra.NumeroPoliza AndAlso x.idCompania = ra.idCompania AndAlso x.NumeroSuplemento = ra.NumeroSuplemento - 1 AndAlso x.idCausaBaja = LugarBajaSuplemento).FirstOrDefault
                        If Not SuplementoAnterior Is Nothing Then
                            If DXMessageBox.Show("¿Desea quitar la causa de baja del suplemento anterior?", "Atención", MessageBoxButton.YesNo) = MessageBoxResult.Yes Then
                                SuplementoAnterior.FechaBaja = Nothing
                                SuplementoAnterior.idCausaBaja = Nothing
                            End If
                        End If
                    End If

                    ' The mandate date is filled in only when the database id, in lower case, is
                    ' one of three names.
                    If bdGestionSeltefen.gestionseltefenEntities.bdga.id.ToLower = "sabado" OrElse
                        bdGestionSeltefen.gestionseltefenEntities.bdga.id.ToLower = "desarrollo" Or
                        bdGestionSeltefen.gestionseltefenEntities.bdga.id.ToLower = "producción" Then
                        If Not ra.FechaMandato.HasValue Then
                            ' Only a mandate document ("DOCRAM.MDTO") that has both a file and a
                            ' check date counts.
                            Dim DocumentoMandato = ra.documentospolizassg.FirstOrDefault(Function(x) x.idDocumentoASolicitar IsNot Nothing AndAlso x.documentosasolicitar.enumeraciones.Codigo = "DOCRAM.MDTO" And x.idFichero IsNot Nothing And x.FechaComprobacion IsNot Nothing)

                            ' Uses the file's date if it has one, otherwise the current time.
                            If DocumentoMandato IsNot Nothing Then ra.FechaMandato = If(DocumentoMandato.ficheros.Fecha IsNot Nothing, DocumentoMandato.ficheros.Fecha, Now)
                        End If
                    End If

                    ' A bank-payment policy without a mandate date gets only a warning. The save
                    ' still goes ahead.
                    If OpcionGuardado = 0 AndAlso ra.idTipoPago IsNot Nothing AndAlso
                        (ra.idTipoPago = (From x In bd.enumeraciones Where x.Codigo = "TIPP.BA").First.idEnumeracion) AndAlso
                        ra.FechaMandato Is Nothing Then

                        ' The splash screen is closed first so the message box is not hidden
                        ' behind it.
                        If DXSplashScreen.IsActive Then DXSplashScreen.Close()
                        DXMessageBox.Show("La póliza no tiene fecha de mandato", "Atención")
                    End If
                End If

                ' Set whenever the checks pass, even on a run where the block above was skipped.
                Me.GuardadoIniciado = True
            End If
        Catch ex As Exception
            ' The ByRef table may still be `Nothing` here, so one is created before the exception
            ' text is added and the save is cancelled.
            If MensajesError Is Nothing Then MensajesError = New Hashtable
            MensajesError.Add("Almacenar-Varios", ex.Message)
            Cancelar = True

        Finally
            ' Disposes the temporary context on every path: success, validation failure or
            ' exception.
            If ctxTmp IsNot Nothing Then ctxTmp.Dispose()
        End Try
    End Sub

End Class
