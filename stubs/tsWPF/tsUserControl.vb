' Stand-in for tsWPF (the maker's WPF framework): tsUserControl, the base of every screen, with its life cycle
' (load -> main data context -> secondary lists -> title -> Cargado) and its save pipeline
' (AntesGuardar -> SaveChanges on the screen's context -> DespuesGuardar).
Imports System.Collections
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Data
Imports System.Windows.Input
Imports DevExpress.Xpf.Bars
Imports DevExpress.Xpf.Docking
Imports DevExpress.Xpf.Editors
Imports DevExpress.Xpf.Grid

Namespace tsWPF
    Public Class tsUserControl
        Inherits UserControl

        Public Delegate Sub ErrorNoControlado(Aplicacion As tsUserControl, ex As Exception)

        Public Event Enlazar(Celda As EditGridCellData, Defecto As Boolean)
        Public Event EjecutarAccion(sender As Object, e As ItemClickEventArgs, idAccion As Integer)
        Public Event ImprimirPlantilla(sender As Object, e As ItemClickEventArgs, idPlantilla As Integer)
        Public Event BotonNuevoPulsado()
        Public Event AntesGuardar(sender As Object, e As ItemClickEventArgs, ByRef Cancelar As Boolean, ByRef MensajesError As Hashtable, OpcionGuardado As Integer)
        Public Event DespuesGuardar(sender As Object, e As ItemClickEventArgs, OpcionGuardado As Integer)
        Public Event DespuesCancelarGuardar(sender As Object, e As ItemClickEventArgs, OpcionGuardado As Integer)
        Public Event ErrorGuardando(sender As Object, ex As Exception, OpcionGuardado As Integer)
        Public Event AntesEliminar(sender As Object, e As ItemClickEventArgs, ByRef Cancelar As Boolean, ByRef MensajesError As Hashtable, ByRef OmitirPreguntaContinuar As Boolean)
        Public Event EstadoCambiado(EstadoAnterior As Comun.EstadosAplicacion, EstadoNuevo As Comun.EstadosAplicacion)
        Public Event ValidarControl(sender As Object, e As ValidationEventArgs, ByRef ErrorValidacion As ErrorValidacion, ByRef ValorOriginalCambiado As Object)
        Public Event CampoActualizado(sender As Object, e As DataTransferEventArgs)
        Public Event TeclaFuncionPulsada(sender As Object, e As KeyEventArgs)
        Public Event OtrosParametrosEstablecido()

        ' The screens open now, for RefrescaAplicaciones.
        Private Shared ReadOnly Abiertas As New List(Of WeakReference)

        Public Property ContenedorAplicacion As ucContenedorAplicacion
        Public Property docpanel As LayoutPanel
        Public Property DockLayoutManager As DockLayoutManager
        Public Property GrupoDocumentos As DocumentGroup
        Public Property Contexto As Object
        Public Property PermisosConcedidos As New Permisos With {.Consultar = True, .Nuevos = True, .Modificar = True, .Eliminar = True, .Impresion = True, .Otros = True}
        Public Property ModoSuperUsuario As Boolean
        ' Set by a screen to opt in or out of being refreshed when another saves; one that never sets it is refreshed too.
        Private _HabilitarRefresco As Boolean?
        Public Property HabilitarRefresco As Boolean
            Get
                Return _HabilitarRefresco.GetValueOrDefault
            End Get
            Set(value As Boolean)
                _HabilitarRefresco = value
            End Set
        End Property
        Public Property GridSeleccion As tsGridControl
        Public Property GridBusqueda As tsGridControl
        Public Property Tipo_ucControlBusqueda As Type
        Public Property OtrosParametros As String
        Public ReadOnly Property ErroresValidacion As New ErroresValidacion
        Protected FuncionAyuda As ApCabLin.Ayuda
        Protected FuncionDiseño As ApCabLin.Diseño
        Protected FuncionError As ErrorNoControlado
        Private _Estado As Comun.EstadosAplicacion
        Private _Cargando As Boolean

        Public Property Estado As Comun.EstadosAplicacion
            Get
                Return _Estado
            End Get
            Set(value As Comun.EstadosAplicacion)
                Dim anterior = _Estado
                _Estado = value
                ' Another state, another record: what EstableceSoloLectura(Boolean) locked is editable again.
                If anterior <> value Then Bloqueados.ForEach(Sub(c) EstableceSoloLectura(c, False)) : Bloqueados.Clear()
                If ContenedorAplicacion IsNot Nothing Then ContenedorAplicacion.MuestraEstado(value)
                If anterior <> value Then RaiseEvent EstadoCambiado(anterior, value)
            End Set
        End Property

        Public Overridable ReadOnly Property idRegistroAplicacionActual As String
            Get
                Return Me.GetType.Name
            End Get
        End Property
        Public Overridable ReadOnly Property DescripcionRegistro As String
            Get
                Return Me.GetType.Name
            End Get
        End Property
        Public Overridable ReadOnly Property NombreTablaBase As String
            Get
                Return ""
            End Get
        End Property
        Public Overridable Function ObtieneBD() As Object
            Return Nothing
        End Function
        Public Overridable Function ObtienePermisos() As Permisos
            Return Nothing
        End Function
        Public Overridable Function EstableceDCPrincipal(Optional Background As Boolean = False, Optional FuerzaNuevo As Boolean = False, Optional Refrescar As Boolean = False) As Comun.EstadosAplicacion
            Return Estado
        End Function
        Public Overridable Sub EstableceDataContextSecundarios(Optional Background As Boolean = False)
        End Sub
        Public Overridable Sub EstableceTitulo()
        End Sub
        Public Overridable Sub Cargado()
        End Sub

        Public Sub New()
            Me.AddHandler(Binding.SourceUpdatedEvent, New EventHandler(Of DataTransferEventArgs)(Sub(s, e)
                                                                                                   RaiseEvent CampoActualizado(e.OriginalSource, e)
                                                                                                   RefrescaEditores(e.OriginalSource)
                                                                                               End Sub))
            Me.AddHandler(Control.MouseDoubleClickEvent, New MouseButtonEventHandler(AddressOf DobleClic), True)
            AddHandler Loaded, Sub(s, e) EnganchaEditores()
        End Sub

        ' Opens the screen as a tab of DocumentGroup and runs its life cycle.
        Public Sub AbreAplicacionEnPestaña(DocumentGroup As DocumentGroup, FuncionAyuda As ApCabLin.Ayuda, FuncionDiseño As ApCabLin.Diseño, FuncionError As ErrorNoControlado, Optional OtrosParametros As String = "", Optional ValorCampoIndice As Object = Nothing, Optional Activar As Boolean = True)
            Me.FuncionAyuda = FuncionAyuda : Me.FuncionDiseño = FuncionDiseño : Me.FuncionError = FuncionError
            TomaContenido()
            GrupoDocumentos = DocumentGroup
            ContenedorAplicacion = New ucContenedorAplicacion(Me)
            docpanel = New DocumentPanel With {.Content = ContenedorAplicacion, .Caption = DescripcionRegistro}
            If DocumentGroup IsNot Nothing Then
                DocumentGroup.Items.Add(docpanel)
                Dim d As DependencyObject = DocumentGroup
                While Comun.dm Is Nothing AndAlso d IsNot Nothing
                    Comun.dm = TryCast(d, DevExpress.Xpf.Docking.DockLayoutManager)
                    d = VisualOrLogicalParent(d)
                End While
                If Activar AndAlso Comun.dm IsNot Nothing Then CObj(Comun.dm.DockController).Activate(docpanel)
            End If
            EstableceOtrosParametros(OtrosParametros)
            Inicia()
        End Sub

        ' Opens the screen alone in a dialog window, with its own toolbar; ShowDialog is True once it saved.
        Public Function AbreVentanaGenerica(FuncionAyuda As ApCabLin.Ayuda, FuncionDiseño As ApCabLin.Diseño, FuncionError As ErrorNoControlado, Optional OtrosParametros As String = "", Optional ValorCampoIndice As Object = Nothing) As dxwGenerica
            Me.FuncionAyuda = FuncionAyuda : Me.FuncionDiseño = FuncionDiseño : Me.FuncionError = FuncionError
            TomaContenido()
            ContenedorAplicacion = New ucContenedorAplicacion(Me)
            Dim w As New dxwGenerica With {.Content = ContenedorAplicacion, .Title = DescripcionRegistro}
            AddHandler DespuesGuardar, Sub(s, e, o) w.Guardado = True
            EstableceOtrosParametros(OtrosParametros)
            Inicia()
            Return w
        End Function

        ' A screen whose XAML puts its content in its own panel (docpanel) or DockLayoutManager shows that content.
        Private Sub TomaContenido()
            If Content IsNot Nothing Then Return
            If docpanel IsNot Nothing Then
                Dim c = docpanel.Content
                docpanel.Content = Nothing
                Content = c
            Else
                Content = DockLayoutManager
            End If
        End Sub

        Private Sub EstableceOtrosParametros(p As String)
            Me.OtrosParametros = p
            RaiseEvent OtrosParametrosEstablecido()
        End Sub

        ' The life cycle: context, rights, main data context, secondary lists, title, Cargado.
        Protected Sub Inicia()
            _Cargando = True
            SyncLock Abiertas
                Abiertas.Add(New WeakReference(Me))
            End SyncLock
            Try
                Contexto = ObtieneBD()
                Dim p = ObtienePermisos()
                If p IsNot Nothing Then PermisosConcedidos = p
                If Not PermisosConcedidos.Consultar Then NoPermitido() : Return
                If Configuracion.FuncionModoSuperUsuario IsNot Nothing Then ModoSuperUsuario = Configuracion.FuncionModoSuperUsuario(Me)
                Estado = EstableceDCPrincipal(False, False, False)
                EstableceDataContextSecundarios(False)
                EstableceTitulo()
                Cargado()
                EnganchaEditores()
                AplicaPermisos()
                If HabilitarRefresco Then RefrescaUC(True)
            Catch ex As Exception
                NotificaError(ex)
            Finally
                _Cargando = False
            End Try
        End Sub

        ' Without the Consultar right the screen does not open: its tab goes (a window is left empty) and the user is told.
        Private Sub NoPermitido()
            If GrupoDocumentos IsNot Nothing Then GrupoDocumentos.Items.Remove(docpanel)
            If ContenedorAplicacion IsNot Nothing Then ContenedorAplicacion.Content = Nothing
            Muestra("No tiene permiso para consultar esta aplicación.")
        End Sub

        Private Sub AplicaPermisos()
            If ContenedorAplicacion Is Nothing Then Return
            Dim p = PermisosConcedidos
            ContenedorAplicacion.btNuevo.IsEnabled = p.Nuevos
            ContenedorAplicacion.btEliminar.IsEnabled = p.Eliminar AndAlso Estado <> Comun.EstadosAplicacion.Nuevo ' a record not yet saved has nothing to delete
            ContenedorAplicacion.btGuardar.IsEnabled = p.Modificar OrElse (p.Nuevos AndAlso Estado = Comun.EstadosAplicacion.Nuevo)
            ContenedorAplicacion.btGuardarYBuscar.IsEnabled = ContenedorAplicacion.btGuardar.IsEnabled
            ContenedorAplicacion.bePlantilla.IsEnabled = p.Impresion
        End Sub

        Friend Sub NotificaError(ex As Exception)
            If FuncionError IsNot Nothing Then
                Try
                    FuncionError(Me, ex)
                Catch
                End Try
            End If
            DevExpress.Xpf.Core.DXMessageBox.Show(ex.Message, "Error")
        End Sub

        ' Reloads the main data context (Refrescar) and the secondary lists, then the title.
        Public Sub RefrescaUC(Optional Background As Boolean = False, Optional FuerzaNuevo As Boolean = False)
            Try
                Estado = EstableceDCPrincipal(Background, FuerzaNuevo, True)
                EstableceDataContextSecundarios(Background)
                EstableceTitulo()
                AplicaPermisos()
            Catch ex As Exception
                NotificaError(ex)
            End Try
        End Sub

        ' Refreshes every other open screen that does not opt out (HabilitarRefresco False), e.g. the lists after a save here;
        ' of those that never set it, only lists (no single record as DataContext, whose unsaved fields may not be in its
        ' context) with nothing unsaved (a closed tab's is no longer open); a save in a dialog window (no DocumentGroup)
        ' leaves those that never set it alone, as the screen that opened the dialog is waiting on it.
        Public Sub RefrescaAplicaciones()
            Dim l As List(Of tsUserControl)
            SyncLock Abiertas
                Abiertas.RemoveAll(Function(w) Not w.IsAlive)
                l = Abiertas.Select(Function(w) TryCast(w.Target, tsUserControl)).Where(Function(u) u IsNot Nothing AndAlso u IsNot Me).ToList
            End SyncLock
            For Each u In l.Where(Function(x) (x.HabilitarRefresco OrElse (x._HabilitarRefresco Is Nothing AndAlso GrupoDocumentos IsNot Nothing AndAlso (x.DataContext Is Nothing OrElse TypeOf x.DataContext Is IEnumerable) AndAlso x.Estado <> Comun.EstadosAplicacion.Nuevo AndAlso x.SinCambios())) AndAlso (x.GrupoDocumentos Is Nothing OrElse x.GrupoDocumentos.Items.Contains(x.docpanel)))
                u.RefrescaUC(True)
            Next
        End Sub

        ' True when the screen's context holds no edits not yet saved (added, deleted or modified rows): a screen that never
        ' asked to be refreshed keeps what is being typed in it.
        Private Function SinCambios() As Boolean
            Try
                If Contexto Is Nothing Then Return True
                Contexto.DetectChanges()
                ' Added 4, Deleted 8, Modified 16, late-bound as the delete below reads the states.
                Return Not CType(Contexto.ObjectStateManager.GetObjectStateEntries(4 Or 8 Or 16), IEnumerable).GetEnumerator.MoveNext
            Catch
                Return True
            End Try
        End Function

        ' Save: pending validation errors and AntesGuardar can stop it; returns True when nothing was saved.
        Public Function Guardar(sender As Object, e As ItemClickEventArgs, Optional MostrarMensajes As Boolean = True, Optional Refrescar As Boolean = True, Optional OpcionGuardado As Integer = 0) As Boolean
            ValidaControlObjetoActual()
            For Each g In Descendientes(Of GridControl)(Me)
                If g.View IsNot Nothing Then g.View.CommitEditing()
            Next
            If ErroresValidacion.Count > 0 Then
                Muestra(String.Join(Environment.NewLine, ErroresValidacion.Select(Function(x) x.Mensaje)))
                Return True
            End If
            Dim Cancelar As Boolean = False
            Dim MensajesError As New Hashtable
            ' The entities are plain classes: the context finds the edited rows now, for the before-save code.
            If Contexto IsNot Nothing Then Contexto.DetectChanges()
            RaiseEvent AntesGuardar(sender, e, Cancelar, MensajesError, OpcionGuardado)
            If MensajesError.Count > 0 Then
                Cancelar = True
                Muestra(String.Join(Environment.NewLine, MensajesError.Values.Cast(Of Object).Select(Function(x) CStr(x))))
            End If
            If Cancelar Then
                RaiseEvent DespuesCancelarGuardar(sender, e, OpcionGuardado)
                Return True
            End If
            Try
                If Contexto Is Nothing Then Contexto = ObtieneBD()
                If Contexto IsNot Nothing Then
                    AñadeRegistroNuevo()
                    Contexto.SaveChanges()
                End If
            Catch ex As Exception
                RaiseEvent ErrorGuardando(sender, ex, OpcionGuardado)
                CierraSplash()
                Muestra("No se han podido guardar los cambios: " & If(ex.InnerException IsNot Nothing, ex.InnerException.Message, ex.Message))
                Return True
            End Try
            CierraSplash()
            RaiseEvent DespuesGuardar(sender, e, OpcionGuardado)
            If Estado = Comun.EstadosAplicacion.Nuevo Then Estado = Comun.EstadosAplicacion.Modificar
            If Refrescar Then
                EstableceTitulo()
                AplicaPermisos()
            End If
            RefrescaAplicaciones()
            Return False
        End Function

        ' A new record that the screen has not added itself goes into its table (NombreTablaBase) before saving.
        Private Sub AñadeRegistroNuevo()
            If String.IsNullOrEmpty(NombreTablaBase) OrElse DataContext Is Nothing Then Return
            If Estado <> Comun.EstadosAplicacion.Nuevo Then Return
            Dim entrada As Object = Nothing
            If Contexto.ObjectStateManager.TryGetObjectStateEntry(DataContext, entrada) Then Return
            CallByName(Contexto, NombreTablaBase, CallType.Get).AddObject(DataContext)
        End Sub

        ' The splash a screen's AntesGuardar left open for the save ("Guardando cambios ...") closes once it is done.
        Private Sub CierraSplash()
            If DevExpress.Xpf.Core.DXSplashScreen.IsActive Then DevExpress.Xpf.Core.DXSplashScreen.Close()
        End Sub

        Private Sub Muestra(texto As String)
            DevExpress.Xpf.Core.DXMessageBox.Show(texto, "Atención", MessageBoxButton.OK, MessageBoxImage.Warning)
        End Sub

        ' The toolbar's Nuevo: a screen that handles BotonNuevoPulsado opens its own new record, otherwise the main
        ' data context is set anew.
        Friend Sub Nuevo()
            If BotonNuevoPulsadoEvent IsNot Nothing Then
                RaiseEvent BotonNuevoPulsado()
            Else
                RefrescaUC(False, True)
            End If
        End Sub

        Friend Sub LanzaAccion(sender As Object, e As ItemClickEventArgs, idAccion As Integer)
            Try
                RaiseEvent EjecutarAccion(sender, e, idAccion)
            Catch ex As Exception
                NotificaError(ex)
            End Try
        End Sub

        Friend Sub LanzaImpresion(sender As Object, e As ItemClickEventArgs, idPlantilla As Integer)
            Try
                RaiseEvent ImprimirPlantilla(sender, e, idPlantilla)
            Catch ex As Exception
                NotificaError(ex)
            End Try
        End Sub

        ' Deleting the current record: AntesEliminar can stop it; the record is taken out of the context and saved.
        Friend Sub Elimina(sender As Object, e As ItemClickEventArgs)
            Dim Cancelar As Boolean = False, Omitir As Boolean = False
            Dim MensajesError As New Hashtable
            RaiseEvent AntesEliminar(sender, e, Cancelar, MensajesError, Omitir)
            If MensajesError.Count > 0 Then Muestra(String.Join(Environment.NewLine, MensajesError.Values.Cast(Of Object).Select(Function(x) CStr(x)))) : Return
            If Cancelar Then Return
            If Not Omitir AndAlso DevExpress.Xpf.Core.DXMessageBox.Show("¿Desea eliminar " & DescripcionRegistro & "?", "Atención", MessageBoxButton.YesNo) <> MessageBoxResult.Yes Then Return
            ' The rows the context holds (Unchanged 2, Modified 16) and their states: the delete also deletes the rows its
            ' record cascades to and unlinks others.
            Dim antes As Dictionary(Of Object, Integer) = Nothing
            Try
                antes = CType(Contexto.ObjectStateManager.GetObjectStateEntries(2 Or 16), IEnumerable).Cast(Of Object)().Where(Function(x) Not x.IsRelationship).ToDictionary(Function(x) x.Entity, Function(x) CInt(x.State))
                Contexto.DeleteObject(DataContext)
                Contexto.SaveChanges()
                RefrescaAplicaciones()
                RefrescaUC(False, True)
            Catch ex As Exception
                ' Not deleted: the record and the rows the delete touched (its cascaded parts too, which a later save would
                ' otherwise delete) are read again as stored (RefreshMode.StoreWins), for the screen to go on with.
                Try
                    Dim cambiadas = antes.Keys.Where(Function(o) CInt(Contexto.ObjectStateManager.GetObjectStateEntry(o).State) <> antes(o)).ToList()
                    Dim modo = [Enum].ToObject(CObj(Contexto).GetType().GetMethods().First(Function(m) m.Name = "Refresh").GetParameters()(0).ParameterType, 1)
                    If cambiadas.Count > 0 Then Contexto.Refresh(modo, cambiadas)
                Catch ' no context, or the database unreachable: nothing to read again
                End Try
                Muestra("No se ha podido eliminar: " & If(ex.InnerException IsNot Nothing, ex.InnerException.Message, ex.Message))
            End Try
        End Sub

        ' Pushes the focused editor's value into its source, so what the user typed is what gets saved.
        Public Sub ValidaControlObjetoActual()
            Dim fe = TryCast(Keyboard.FocusedElement, DependencyObject)
            While fe IsNot Nothing
                Dim be = TryCast(fe, BaseEdit)
                If be IsNot Nothing Then
                    ' Typed text reaches EditValue when the editor commits it (validated first).
                    be.DoValidate()
                    Return
                End If
                fe = VisualOrLogicalParent(fe)
            End While
        End Sub

        ' Runs the screen's ValidarControl on an editor now, as when the user leaves it.
        Public Sub FuerzaValidarControl(Control As BaseEdit)
            Control.DoValidate()
        End Sub

        ' Every editor of the screen validates (through ValidarControl, those of a tsLayoutItem); an error is kept in ErroresValidacion.
        ' A grid's edited row, as a field the screen recomputes on a change (CampoActualizado), may change the record's
        ' other fields (its totals): the editors show them then too.
        Private ReadOnly Enganchados As New HashSet(Of BaseEdit)
        Private ReadOnly VistasEnganchadas As New HashSet(Of GridViewBase)
        Private Sub EnganchaEditores()
            For Each be In Descendientes(Of BaseEdit)(Me)
                If Enganchados.Add(be) Then AddHandler be.Validate, AddressOf AlValidar
            Next
            For Each g In Descendientes(Of GridControl)(Me)
                Dim v = TryCast(g.View, GridViewBase)
                If v Is Nothing OrElse Not VistasEnganchadas.Add(v) Then Continue For
                AddHandler v.RowUpdated, Sub(s As Object, e As RowEventArgs) RefrescaEditores(Nothing)
                AddHandler v.CellValueChanged, Sub(s As Object, e As CellValueChangedEventArgs) RefrescaEditores(Nothing)
            Next
        End Sub

        ' The entities raise no PropertyChanged: the editors but one re-read their fields.
        Private Sub RefrescaEditores(excepto As Object)
            For Each otro In Descendientes(Of BaseEdit)(Me)
                If otro IsNot excepto Then BindingOperations.GetBindingExpression(otro, BaseEdit.EditValueProperty)?.UpdateTarget()
            Next
        End Sub

        Private Sub AlValidar(sender As Object, e As ValidationEventArgs)
            Dim ev As ErrorValidacion = Nothing
            Dim original As Object = Nothing
            Dim li = TryCast(LogicalTreeHelper.GetParent(TryCast(sender, DependencyObject)), tsLayoutItem)
            Dim clave = "validando-" & If(li IsNot Nothing, li.PropiedadesTS.NombreCampo, "")
            ' The screen's ValidarControl is for the editors of its tsLayoutItems, the ones that know their field (every
            ' handler reads the editor's parent's PropiedadesTS); others only validate themselves.
            Try
                If li IsNot Nothing Then RaiseEvent ValidarControl(sender, e, ev, original)
            Catch ex As Exception
                ev = New ErrorValidacion(clave, sender, ex.Message, ex, Nothing)
            End Try
            If ev Is Nothing AndAlso Not e.IsValid Then ev = New ErrorValidacion(clave, sender, CStr(e.ErrorContent), Nothing, Nothing)
            If ev IsNot Nothing Then
                ErroresValidacion.AgregaError(ev)
                e.IsValid = False
                e.ErrorContent = ev.Mensaje
            Else
                ErroresValidacion.EliminaError(clave)
            End If
            ' The other editors show what the handler set on their fields.
            RefrescaEditores(sender)
        End Sub

        ' Row errors of a grid, kept as "TSGC-<object>:<row>:<key>" and shown on the row.
        Public Sub AgregaErroresTSGC(gc As tsGridControl, Errores As Hashtable, e As GridRowValidationEventArgs)
            Dim prefijo = "TSGC-" & gc.PropiedadesTS.NumeroObjeto.ToString & ":" & e.RowHandle.ToString & ":"
            For Each k In Errores.Keys
                ErroresValidacion.AgregaError(New ErrorValidacion(prefijo & CStr(k), gc, CStr(Errores(k)), Nothing, Nothing))
            Next
            e.IsValid = False
            e.ErrorContent = String.Join(Environment.NewLine, Errores.Values.Cast(Of Object).Select(Function(x) CStr(x)))
        End Sub

        ' Makes the whole screen read-only, its editors and grids (a change log, a closed year's entry, a claim without the
        ' Modificar right), the screen then opening up what stays editable (tvDocumentos.AllowEditing, ucCompania's
        ' exceptions); saving stays as the rights and the screen set it. Until the state changes (see Estado). A new record
        ' stays editable: the Nuevos right lets it be made (ucEntidad, which calls this on every state change, grants it on sabado).
        Private ReadOnly Bloqueados As New List(Of FrameworkElement)
        Public Sub EstableceSoloLectura(PermitirGuardar As Boolean)
            If Estado = Comun.EstadosAplicacion.Nuevo Then Return
            For Each c In Descendientes(Of FrameworkElement)(Me)
                Dim editable = If(TypeOf c Is BaseEdit, Not CType(c, BaseEdit).IsReadOnly, TypeOf c Is GridControl AndAlso TypeOf CType(c, GridControl).View Is TableView AndAlso CType(CType(c, GridControl).View, TableView).AllowEditing)
                If editable Then EstableceSoloLectura(c, True) : Bloqueados.Add(c)
            Next
        End Sub
        ' Same, leaving the given layout items (their editors) as they were set by Excepciones' opposite.
        Public Sub EstableceSoloLectura(Excepciones As IEnumerable(Of tsLayoutItem), SoloLectura As Boolean)
            For Each li In Excepciones
                EstableceSoloLectura(li, SoloLectura)
            Next
        End Sub
        Public Shared Sub EstableceSoloLectura(Control As DependencyObject, SoloLectura As Boolean)
            If Control Is Nothing Then Return
            Dim be = TryCast(Control, BaseEdit)
            If be IsNot Nothing Then be.IsReadOnly = SoloLectura : Return
            Dim gc = TryCast(Control, GridControl)
            If gc IsNot Nothing Then
                Dim tv = TryCast(gc.View, TableView)
                If tv IsNot Nothing Then tv.AllowEditing = Not SoloLectura
                Return
            End If
            For Each c In Descendientes(Of DependencyObject)(Control).Where(Function(x) TypeOf x Is BaseEdit OrElse TypeOf x Is GridControl)
                EstableceSoloLectura(c, SoloLectura)
            Next
        End Sub

        Public Sub AñadeLog(Tipo As Enumeraciones.TipoLog, Titulo As String, Mensaje As String, ex As Exception)
            Trace.WriteLine(String.Format("{0:s} [{1}] {2}: {3}", Date.Now, Tipo, Titulo, Mensaje))
            If ex IsNot Nothing Then Trace.WriteLine(ex.ToString)
        End Sub

        ' A new empty folder under Base, for files the screen writes.
        Public Function ObtieneDirectorioAleatorioInicial(Base As String) As String
            Dim d = IO.Path.Combine(If(Base, IO.Path.GetTempPath), IO.Path.GetRandomFileName.Replace(".", ""))
            IO.Directory.CreateDirectory(d)
            Return d
        End Function

        ' Writes Datos as XML to Fichero (Comprimir: gzip it).
        Public Sub Serializar(Datos As Object, Fichero As String, Comprimir As Boolean)
            Dim xs As New Xml.Serialization.XmlSerializer(Datos.GetType)
            Using fs = IO.File.Create(Fichero)
                If Comprimir Then
                    Using gz As New IO.Compression.GZipStream(fs, IO.Compression.CompressionMode.Compress)
                        xs.Serialize(gz, Datos)
                    End Using
                Else
                    xs.Serialize(fs, Datos)
                End If
            End Using
        End Sub

        Protected Overrides Sub OnPreviewKeyDown(e As KeyEventArgs)
            MyBase.OnPreviewKeyDown(e)
            ' F10 and Alt+F-key come as Key.System with the key in SystemKey, which the screens' handlers read.
            Dim k = If(e.Key = Key.System, e.SystemKey, e.Key)
            If k >= Key.F1 AndAlso k <= Key.F12 Then RaiseEvent TeclaFuncionPulsada(Me, e)
        End Sub

        ' A double click on a grid cell follows its link: Enlazar with the grid's current column (the clicked cell's).
        Private Sub DobleClic(sender As Object, e As MouseButtonEventArgs)
            If _Cargando Then Return
            Dim d = TryCast(e.OriginalSource, DependencyObject)
            Dim gc As GridControl = Nothing
            Dim enCelda As Boolean = False
            While d IsNot Nothing AndAlso gc Is Nothing
                If TypeOf d Is DataGridCell Then enCelda = True
                gc = TryCast(d, GridControl)
                d = VisualOrLogicalParent(d)
            End While
            If gc Is Nothing OrElse gc.View Is Nothing OrElse Not enCelda OrElse gc.CurrentColumn Is Nothing Then Return
            Dim tv = TryCast(gc.View, TableView)
            Dim celda As New EditGridCellData(gc.View) With {.Column = gc.CurrentColumn}
            Try
                RaiseEvent Enlazar(celda, True)
            Catch ex As Exception
                NotificaError(ex)
            End Try
        End Sub

        Friend Shared Function VisualOrLogicalParent(d As DependencyObject) As DependencyObject
            Dim p As DependencyObject = Nothing
            If TypeOf d Is Media.Visual OrElse TypeOf d Is Media.Media3D.Visual3D Then p = Media.VisualTreeHelper.GetParent(d)
            If p Is Nothing Then p = LogicalTreeHelper.GetParent(d)
            Return p
        End Function

        Friend Shared Iterator Function Descendientes(Of T As DependencyObject)(raiz As DependencyObject) As IEnumerable(Of T)
            For Each h In LogicalTreeHelper.GetChildren(raiz).OfType(Of DependencyObject)()
                If TypeOf h Is T Then Yield DirectCast(h, T)
                For Each n In Descendientes(Of T)(h)
                    Yield n
                Next
            Next
        End Function
    End Class
End Namespace
