' Runs the toolbar actions of the policy control: each action number either opens another control
' for the current policy, saves first and then opens one, writes a stored file to disk, or pulls
' the policy's documents from the insurer's service. For the download action, each document in the
' service's list is fetched and hashed. It is added only if no attached document has the same
' hash, and the context is saved after each one. Any exception closes the splash screen, is logged
' with the policy number and server, and is shown to the user.
Imports System.Data.Entity
Imports System.Data.Objects
Imports System.IO
Imports bdGestionSeltefen.Utilidades
Imports DevExpress.Xpf.Bars
Imports DevExpress.Xpf.Core
Imports DevExpress.Xpf.Core.Serialization
Imports DevExpress.Xpf.Docking
Imports DevExpress.Xpf.Grid
Imports DevExpress.Xpf.LayoutControl
Imports DevExpress.Xpf.Printing
Imports GestionSeltefen.ProcesosTS
Imports tsl5
Imports tsl5.Utilidades
Imports tsWPF
Imports tsWPF.Comun
Imports AccesoWSZurichDocumentos

Partial Public Class ucPolizaSG
    Inherits tsWPF.tsUserControl

#Region "Ejecutar Acción"

    ''' <summary>
    ''' Dispatches on idAccion; numbers without a Case do nothing. Every failure, including First
    ''' finding no row, ends in the shared Catch.
    ''' </summary>
    Private Async Function ucPolizaSG_EjecutarAccionAsync(sender As Object, e As ItemClickEventArgs, idAccion As Integer) As Task Handles Me.EjecutarAccion
        Try
            Select Case idAccion
                Case 3 'crear suplemento y cargar los datos de la poliza que lo invoca.
                    ' A supplement needs both a non-empty policy number and a record already being
                    ' edited; a new record is rejected even if a number was typed.
                    If (ra.NumeroPoliza.NothingAVacio <> "" AndAlso Estado = tsWPF.Comun.EstadosAplicacion.Modificando) Then
                        ' The current idPoliza is passed as the second constructor argument so the
                        ' new control starts from this policy.
                        FuncionesDinamicas.AbrirAp(New ucPolizaSG(Nothing, ra.idPoliza, Nothing), "")
                    Else
                        DXMessageBox.Show("No se puede crear suplemento de póliza nueva y además debe tener nº de póliza.")
                    End If
                Case 4
                    If Me.Estado <> EstadosAplicacion.Nuevo Then
                        ' Supplement 0 has nothing earlier to compare with, so comparison needs a
                        ' number of at least 1.
                        If ra.NumeroSuplemento > 0 Then
                            ' Looks for the immediately preceding supplement of the same policy;
                            ' for supplement 3 it needs supplement 2 to exist.
                            If bd.polizassg.Any(Function(x) x.NumeroPoliza = ra.NumeroPoliza And x.NumeroSuplemento = ra.NumeroSuplemento - 1) Then
                                ' The parameter string is policy number, supplement and id joined
                                ' by semicolons, for example "123;3;45".
                                FuncionesDinamicas.AbrirAp(New ucDifSuplPol(), (ra.NumeroPoliza & ";" & ra.NumeroSuplemento.ToString() & ";" & _idPoliza.ToString()))
                            Else
                                DXMessageBox.Show("No se puede imprimir cambios del Suplemento  no Póliza/Suplemento anterior.")
                            End If
                        Else
                            DXMessageBox.Show("No se puede imprimir cambios del Suplemento si no tiene Suplemento la póliza.")
                        End If
                    Else
                        DXMessageBox.Show("Tienes que almacenar primero el Suplemento.")
                    End If
                Case 5
                    Dim _guardado As Boolean
                    ' A save is attempted only when the Save button is enabled; otherwise the
                    ' record is taken as already saved.
                    If ContenedorAplicacion.btGuardar.IsEnabled Then
                        ' The result is negated, so the action goes ahead only when Guardar
                        ' returns False.
                        _guardado = Not Guardar(Nothing, Nothing)
                    Else
                        _guardado = True
                    End If
                    If _guardado Then
                        FuncionesDinamicas.AbrirAp(New ucRecibo(Nothing, Nothing, ra.idPoliza), "")
                    End If
                Case 6
                    Dim _guardado As Boolean
                    If ContenedorAplicacion.btGuardar.IsEnabled Then
                        _guardado = Not Guardar(Nothing, Nothing)
                    Else
                        _guardado = True
                    End If

                    If _guardado Then
                        FuncionesDinamicas.AbrirAp(New ucSiniestro(Nothing, ra.idPoliza), "")
                    End If
                Case 7 ' Gestión documental
                    Dim _guardado As Boolean
                    If ContenedorAplicacion.btGuardar.IsEnabled Then
                        ' Same pre-save as the other actions, but passing 1 as the fifth argument.
                        _guardado = Not Guardar(Nothing, Nothing, , , 1)
                    Else
                        _guardado = True
                    End If

                    If _guardado Then
                        Dim dxwDocumentos As New dxwDocsASolicitar(bd, ra.idRamo)
                        ' Documents are generated only when the dialog returns True. The selection
                        ' dxwDocumentos.ldSel is then saved at once.
                        If dxwDocumentos.ShowDialog Then
                            bdGestionSeltefen.documentospolizassg.GeneraDocumentosASolicitar(bd, ra, dxwDocumentos.ldSel)
                            Guardar(Nothing, Nothing, False, False, 1) 'Para que no lo cierre.
                        End If
                    End If
                Case 8 'Descargar Presupuesto.
                    If ra.idFicheroPresupuesto IsNot Nothing Then
                        ' Each download goes to a fresh random folder under the temporary path,
                        ' using the stored file name.
                        Dim _ruta = ObtieneDirectorioAleatorioInicial(Comun.RutaTemporal) & "\" & ra.ficheros.NombreFichero
                        Utilidades.ByteArrayAFichero(ra.ficheros.Fichero, _ruta, True)
                        ' Opens the written file with whatever program the system associates with
                        ' its extension.
                        Process.Start(_ruta)
                    End If

                Case 9
                    ' The splash stays open across the awaits below and must be closed on every
                    ' exit path, including the Catch.
                    DXSplashScreen.Show(Of SplashScreenJalberen)(WindowStartupLocation:=WindowStartupLocation.CenterScreen)
                    'lo cargamos
                    DXSplashScreen.SetState("Obteniendo Documentos de la póliza desde la Compañía ...")
                    Dim _codigoCompania As String = ra.companias.Codigo
                    ' Only the company coded "0013" has a document service here; any other code
                    ' closes the splash and shows a notice.
                    Select Case _codigoCompania
                        Case "0013"
                            Dim _claveCompania As Integer = bd.companias.First(Function(x) x.Codigo = "0013").idCompania
                            Dim _claveTipoDocumento As Integer = (From X In bd.enumeraciones Where X.Codigo = "TIPFIC.DOCPOL").First.idEnumeracion
                            Dim _fechaUltimaActualizacionDocumentosPorApis = New Date(2024, 10, 5)
                            ' Two alphabetic values of this configuration enumeration are the
                            ' service constructor's arguments.
                            Dim _ApiTipo As bdGestionSeltefen.enumeraciones = bd.enumeraciones.First(Function(x) x.Codigo = "CONF.0013")
                            ' Create the service
                            Dim _ServicioDocumentos As ServicioDocumentos = New ServicioDocumentos(_ApiTipo.ValorAlfabetico1, _ApiTipo.ValorAlfabetico2)

                            ' Left-pads with zeros to 14 characters, so "12345" becomes
                            ' "00000000012345"; longer numbers pass unchanged.
                            Dim _policyNumber As String = ra.NumeroPoliza.PadLeft(14, "0"c)

                            ' The padded number and the list's policyVersion are reused for every
                            ' download call below.
                            Dim _respuesta = Await _ServicioDocumentos.ObtenerDocumentosAsync(_policyNumber, -1)

                            'Para cada documento obtenido comprobamos por su hash si ya está en documentospolizassg, si no está lo guardamos.

                            Dim _Documentos As IEnumerable(Of ObtenerDocumentos.Document) = _respuesta.Document.Where(Function(x) Not String.IsNullOrEmpty(x.documentTypeDesc))

                            ' Descargamos la lista de documentos del proveedor      
                            Dim Cuenta As Integer = 0
                            ' Only list entries with a non-empty type description are downloaded;
                            ' the rest are skipped.
                            For Each _datodocumento As ObtenerDocumentos.Document In _Documentos

                                Dim _codigoHash As String
                                Dim _respuestaDescarga = Await _ServicioDocumentos.DescargarDocumentoAsync("", _datodocumento.documentCode, False, _policyNumber, _respuesta.policyVersion)
                                ' The hash of the downloaded bytes is the duplicate key, so the
                                ' same content under a new document code is not stored twice.
                                _codigoHash = crypt.SHA1(_respuestaDescarga.documentFileContent.data)

                                Dim _DocumentoPoliza = ra.documentospolizassg.FirstOrDefault(Function(x) x.Hash = _codigoHash)
                                If _DocumentoPoliza Is Nothing Then
                                    ' Cuenta counts only newly added documents, not updated ones.
                                    Cuenta += 1
                                    _DocumentoPoliza = New bdGestionSeltefen.documentospolizassg

                                    'Si _DocumentoPoliza es Nothing es que no esta guardado y lo guardamos.
                                    ' Guardamos el documento
                                    Dim _fichero = New bdGestionSeltefen.ficheros
                                    _fichero.Descripcion = _datodocumento.documentTypeDesc
                                    _fichero.Fecha = DateTime.Now
                                    _fichero.idTipo = _claveTipoDocumento
                                    _fichero.Fichero = _respuestaDescarga.documentFileContent.data
                                    ' Invalid file-name characters split the description and are
                                    ' joined back with underscores, so "Cond/Part" with code "A1"
                                    ' gives "Cond_Part_A1.pdf".
                                    _fichero.NombreFichero = String.Join("_", _fichero.Descripcion.Split(Path.GetInvalidFileNameChars())) & "_" & _datodocumento.documentCode & ".pdf"
                                    ' idAplicacion links the file to this policy's id.
                                    _fichero.idAplicacion = ra.idPoliza

                                    _DocumentoPoliza.Descripcion = _datodocumento.documentTypeDesc.ToUpper
                                    _DocumentoPoliza.ficheros = _fichero
                                    _DocumentoPoliza.FechaComprobacion = DateTime.Now
                                    _DocumentoPoliza.Fecha = DateTime.Now
                                    _DocumentoPoliza.Codigo = _datodocumento.documentCode
                                    _DocumentoPoliza.Hash = _codigoHash

                                    ' The provider's type code is mapped to the local document
                                    ' type.
                                    _DocumentoPoliza.Tipo = ObtieneTipoDocumento(_datodocumento.typeCode)

                                    ra.documentospolizassg.Add(_DocumentoPoliza)
                                Else
                                    'Si _DocumentoPoliza no es Nothing es que esta y se actualiza el documentospolizassg
                                    _DocumentoPoliza.Codigo = _datodocumento.documentCode
                                    ' An existing match keeps its file and dates; only its code
                                    ' and type are refreshed.
                                    _DocumentoPoliza.Tipo = ObtieneTipoDocumento(_datodocumento.typeCode)
                                End If
                                ' Saving inside the loop keeps documents already handled even if a
                                ' later download throws.
                                bd.SaveChanges()
                            Next

                            If DXSplashScreen.IsActive Then DXSplashScreen.Close()
                            DXMessageBox.Show("Se han descargado " & Cuenta.ToString & " documentos de la compañía.")
                            ' Reloads the control so the newly attached documents become visible.
                            RefrescaUC(True, False)
                        Case Else
                            If DXSplashScreen.IsActive Then DXSplashScreen.Close()
                            DXMessageBox.Show("Opción no disponible para esta compañía", "Atención")
                    End Select

            End Select

        Catch ex As Exception
            ' Closes the splash if an error came while it was showing.
            If DXSplashScreen.IsActive Then DXSplashScreen.Close()
            ' The log text includes the policy number and database server to help locate the
            ' failing record.
            AñadeLog(Enumeraciones.TipoLog.TodasAplicaciones, "En ucPolizaSG_EjecutarAccionAsync.", "Rutina: ucPolizaSG_EjecutarAccionAsync. Poliza:" & ra.NumeroPoliza & " " & bdGestionSeltefen.gestionseltefenEntities.bdga.Servidor & " " & ex.Message, ex)
            DXMessageBox.Show(ex.Message, "Error")
        End Try
    End Function
#End Region

End Class
