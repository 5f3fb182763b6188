' Edits a model journal entry (asientosmodelos) and its model lines (apuntesmodelo) in a grid.
' ObtieneBD creates the context kept in bd, and it is the only place bd is assigned, so every
' member that queries bd needs it to have run first. EstableceDCPrincipal loads an existing entry,
' builds a new one, or builds a new one seeded with copies of the lines of an accounting entry,
' and binds the grid to that entry's line collection. Before a save the debit and credit totals
' are checked, and after it the control switches to the saved id. Grid handlers fill cells from
' lookup dialogs or earlier rows, and expand dotted account numbers.
Imports tsWPF
Imports bdGestionSeltefen
Imports DevExpress.Xpf.Core
Imports System.Data.Entity
Imports DevExpress.Xpf.Grid
Imports DevExpress.Xpf.Editors
Imports System.Data.Objects.DataClasses
Imports tsl5.Extensiones

Public Class ucAsientoModelo : Inherits tsUserControl

    ''' <summary>
    ''' Context used by every query and by both lookup dialogs.
    ''' </summary>
    Dim bd As gestionseltefenEntities
    ''' <summary>
    ''' Nothing means a new entry. DespuesGuardar sets it to the saved id.
    ''' </summary>
    Friend _idAsiento As Integer?
    ''' <summary>
    ''' Cleared after a save, so a later forced new entry does not copy the source lines again.
    ''' </summary>
    Friend _idAsientoACopiar As Integer? = Nothing ' Cuando se usa este parametro es que se crea asiento modelo a partir de asiento de contabilidad.
    ''' <summary>
    ''' Entry currently bound. It is set by EstableceDCPrincipal and read by the save and Enter
    ''' handlers.
    ''' </summary>
    Dim ra As asientosmodelos
    Public Sub New(Optional ByVal idAsiento As Integer? = Nothing, Optional ByVal idAsientoACopiar As Integer? = Nothing)

        ' Llamada necesaria para el diseñador.
        InitializeComponent()

        ' Agregue cualquier inicialización después de la llamada a InitializeComponent().
        Me._idAsiento = idAsiento
        Me._idAsientoACopiar = idAsientoACopiar

    End Sub
    Public Overrides ReadOnly Property idRegistroAplicacionActual As String
        Get
            ' All unsaved records share one id. Saved ones are keyed by the Codigo of the bound
            ' entry.
            If Me.Estado = Comun.EstadosAplicacion.Nuevo Then
                Return "AsientosModelo.Nuevo"
            Else
                Return "AsientosModelo." & CType(DataContext, asientosmodelos).Codigo.ToString
            End If
        End Get
    End Property


    Public Overrides ReadOnly Property DescripcionRegistro As String
        Get
            Return "AsientosModelo"
        End Get
    End Property

    Public Overrides ReadOnly Property NombreTablaBase As String
        Get
            Return "asientosmodelos"
        End Get
    End Property

    Public Overrides Sub EstableceDataContextSecundarios(Optional Background As Boolean = False)
        Me.cbTipoDocumento.ItemsSource = apuntes.ListaTiposDocumentos
    End Sub

    Public Overrides Sub EstableceTitulo()
        If Me.Estado = Comun.EstadosAplicacion.Modificacion Then

            Dim dtc As asientosmodelos = CType(DataContext, asientosmodelos)
            ' The title uses idAsientoModelo, while idRegistroAplicacionActual uses Codigo.
            Me.docpanel.Caption = "Asiento Modelo " & dtc.idAsientoModelo.ToString
            Me.docpanel.Tag = "Asiento Modelo." & dtc.idAsientoModelo.ToString
        Else
            Me.docpanel.Caption = "Asiento Modelo Nuevo"
            Me.docpanel.Tag = "Asiento Modelo.Nuevo"
        End If

    End Sub

    Public Overrides Sub Cargado()
        Me.tvApuntesModelo.ShowSearchPanel(False)
    End Sub


    ''' <summary>
    ''' FuerzaNuevo builds a new entry even when _idAsiento is set. Background and Refrescar are not
    ''' read here. The returned state tells whether the entry is new or being modified.
    ''' </summary>
    Public Overrides Function EstableceDCPrincipal(Optional Background As Boolean = False, Optional FuerzaNuevo As Boolean = False, Optional Refrescar As Boolean = False) As Comun.EstadosAplicacion

        If FuerzaNuevo OrElse Not _idAsiento.HasValue Then 'Nuevo
            ra = New asientosmodelos
            ra.FechaIntroduccion = Now
            ' First throws if the current user id has no row in usuarios.
            ra.usuarios = bd.usuarios.First(Function(x) x.idUsuario = Utilidades.dsc.idUsuario)

            If _idAsientoACopiar.HasValue Then 'Se va a crear un asiento modelo a partir de un asiento de contabilidad. Se copian datos generales y apuntes
                ' First throws if the source entry does not exist.
                Dim asientoOriginal As asientos = bd.asientos.First(Function(x) x.idAsiento = _idAsientoACopiar)


                ' Each source line becomes a new apuntesmodelo added to ra. The account is kept as
                ' its number, not as a link to the cuentas row.
                For Each ap As apuntes In asientoOriginal.apuntes
                    Dim nap As New apuntesmodelo
                    ra.apuntesmodelo.Add(nap)
                    With nap
                        .NumeroCuenta = ap.cuentas.NumeroCuenta
                        .Concepto = ap.Concepto
                        .Debe = ap.Debe
                        .Haber = ap.Haber
                        .idConcepto = ap.idConcepto
                        .NumeroDocumento = ap.NumeroDocumento
                        .TipoDocumento = ap.TipoDocumento
                    End With
                Next


            End If


            Me.DataContext = ra
            ' The grid edits ra.apuntesmodelo, the same collection that the save check sums.
            Me.gcApuntesModelos.ItemsSource = ra.apuntesmodelo
            Return Comun.EstadosAplicacion.Nuevo
        Else
            Dim idAsientoModelo = _idAsiento.Value
            ' First throws if no model entry has this id.
            ra = bd.asientosmodelos.First(Function(X) X.idAsientoModelo = idAsientoModelo)

            Me.DataContext = ra
            Me.gcApuntesModelos.ItemsSource = ra.apuntesmodelo
            Return Comun.EstadosAplicacion.Modificacion
        End If
    End Function

    Public Overrides Function ObtieneBD() As Object
        ' The new context is also kept in bd for the other members.
        bd = gestionseltefenEntities.NuevoContexto(False, False, True, Nothing, True, Nothing)
        Return bd
    End Function

    Public Overrides Function ObtienePermisos() As tsWPF.Permisos
        ' Permissions are read for the accounting application code and the current user.
        Return Utilidades.ObtienePermisos(bd, "AP.CONTABILIDAD", Utilidades.dsc.idUsuario)
    End Function

    ''' <summary>
    ''' Rejects a save by setting Cancelar and returning the messages. Totals are rounded to two
    ''' decimals, half away from zero, before comparing, so float noise from summing does not fail a
    ''' balanced entry. For example, 100.10 and 0.20 in Debe against 100.30 in Haber compare as
    ''' 100.3 = 100.3.
    ''' </summary>
    Private Sub ucAsientoModelo_AntesGuardar(ByVal sender As Object, ByVal e As DevExpress.Xpf.Bars.ItemClickEventArgs, ByRef Cancelar As Boolean, ByRef MensajesError As System.Collections.Hashtable, ByVal OpcionGuardado As Integer) Handles Me.AntesGuardar
        ' This local shadows the field and reads the bound entry from DataContext.
        Dim ra As asientosmodelos = DataContext
        Dim ht As New Hashtable

        Dim TotalDebe As Double = Math.Round(ra.apuntesmodelo.Sum(Function(x) x.Debe), 2, MidpointRounding.AwayFromZero)
        Dim TotalHaber As Double = Math.Round(ra.apuntesmodelo.Sum(Function(x) x.Haber), 2, MidpointRounding.AwayFromZero)

        If TotalDebe <> TotalHaber Then ht.Add("Almacenar-SUMA", "La suma del Debe no coincide con la suma del Haber")
        ' A zero total fails even when balanced. With lines present it reports the zero-sum
        ' message. With no lines, 0 = 0 passes the balance check, so only the lines message
        ' appears.
        If TotalDebe = 0 Then
            If ra.apuntesmodelo.Count > 0 Then
                ht.Add("Almacenar-suma0", "La suma de los apuntes no puede ser 0")
            Else
                ht.Add("Almacenar-0Apuntes", "Es obligatorio meter al menos 2 apuntes")
            End If
        End If

        ' MensajesError is replaced only when at least one check failed.
        If ht.Count > 0 Then
            MensajesError = ht
            Cancelar = True
        End If
    End Sub

    ''' <summary>
    ''' If no row is focused, a new row is started so the chosen concept has a line to go into. The
    ''' editor is opened later, at Render priority, after the grid has laid out the row.
    ''' </summary>
    Private Sub BtConcepto_DefaultButtonClick(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs)
        Try


            Dim dxw As dxwConceptosPredefinidos

            Dim dtc As asientosmodelos = DataContext
            If Me.gcApuntesModelos.CurrentItem Is Nothing Then
                Me.tvApuntesModelo.AddNewRow()
            End If

            ' Taken before the dialog opens. After AddNewRow it is the new row.
            Dim dt As apuntesmodelo = gcApuntesModelos.CurrentItem

            If Me.tvApuntesModelo.ActiveEditor Is Nothing Then
                Me.Dispatcher.BeginInvoke(New Action(Sub()
                                                         Me.tvApuntesModelo.ShowEditor()
                                                     End Sub), System.Windows.Threading.DispatcherPriority.Render)
            End If

            dxw = New dxwConceptosPredefinidos(bd)

            If dxw.ShowDialog Then
                ' The chosen concept is reloaded through bd. First throws if the id is missing.
                Dim elconcepto As conceptosapuntes = bd.conceptosapuntes.First(Function(x) x.idConcepto = dxw.idConcepto)
                dt.Concepto = elconcepto.Concepto
                dt.idConcepto = elconcepto.idConcepto

                ' The open editor gets the value too, because PostEditor writes the editor's value
                ' back into the cell and would otherwise overwrite dt.Concepto with the old text.
                If Me.tvApuntesModelo.ActiveEditor IsNot Nothing Then Me.tvApuntesModelo.ActiveEditor.EditValue = elconcepto.Concepto
                Me.tvApuntesModelo.PostEditor()
                Me.tvApuntesModelo.CloseEditor()

                Me.gcApuntesModelos.RefreshRow(Me.tvApuntesModelo.FocusedRowHandle)
                Me.tvApuntesModelo.MoveNextCell()

            End If
        Catch ex As Exception
            ' Errors are logged and shown, not rethrown.
            ErrorNoControladoAp(Me, ex)
            DXMessageBox.Show(ex.Message, "Error")
        End Try
    End Sub

    Private Sub ucAsientoModelo_DespuesGuardar(ByVal sender As Object, ByVal e As DevExpress.Xpf.Bars.ItemClickEventArgs, ByVal OpcionGuardado As Integer) Handles Me.DespuesGuardar
        Me._idAsientoACopiar = Nothing
        ' ra.idAsientoModelo holds the key assigned by the save, so the next EstableceDCPrincipal
        ' opens the entry for modification.
        Me._idAsiento = ra.idAsientoModelo

    End Sub

    ''' <summary>
    ''' Enter in one of three columns of the new-item row copies that column's value from the first
    ''' line that has one, so repeated concepts, document types or numbers need not be retyped.
    ''' Other columns and existing rows are left as they are.
    ''' </summary>
    Private Sub gcApuntesModelo_EnterPulsado() Handles gcApuntesModelos.EnterPulsado
        Select Case Me.gcApuntesModelos.CurrentColumn.FieldName.ToLower
            Case "concepto"
                If Me.tvApuntesModelo.FocusedRowHandle = DataControlBase.NewItemRowHandle Then
                    Dim lp As apuntesmodelo = Me.gcApuntesModelos.CurrentItem
                    ' Both the text and idConcepto are copied so they stay paired.
                    Dim pr As apuntesmodelo = (ra.apuntesmodelo).FirstOrDefault(Function(x) x.Concepto <> "")
                    If Not pr Is Nothing Then
                        lp.idConcepto = pr.idConcepto
                        lp.Concepto = pr.Concepto
                    End If
                    Me.gcApuntesModelos.RefreshRow(Me.tvApuntesModelo.FocusedRowHandle)

                End If

            Case "tipodocumento"
                If Me.tvApuntesModelo.FocusedRowHandle = DataControlBase.NewItemRowHandle Then
                    Dim lp As apuntesmodelo = Me.gcApuntesModelos.CurrentItem
                    Dim pr As apuntesmodelo = (ra.apuntesmodelo).FirstOrDefault(Function(x) x.TipoDocumento.HasValue)
                    If Not pr Is Nothing Then lp.TipoDocumento = pr.TipoDocumento
                    Me.gcApuntesModelos.RefreshRow(Me.tvApuntesModelo.FocusedRowHandle)

                End If
            Case "numerodocumento"
                If Me.tvApuntesModelo.FocusedRowHandle = DataControlBase.NewItemRowHandle Then
                    Dim lp As apuntesmodelo = Me.gcApuntesModelos.CurrentItem
                    Dim pr As apuntesmodelo = (ra.apuntesmodelo).FirstOrDefault(Function(x) CType(x.NumeroDocumento, String).NothingAVacio <> "")
                    If Not pr Is Nothing Then lp.NumeroDocumento = pr.NumeroDocumento
                    Me.gcApuntesModelos.RefreshRow(Me.tvApuntesModelo.FocusedRowHandle)

                End If
        End Select

    End Sub

    ''' <summary>
    ''' Only the account number column is handled. Errors are reported in place and not rethrown.
    ''' </summary>
    Private Sub tvApuntesModelo_CellValueChanged(ByVal sender As Object, ByVal e As DevExpress.Xpf.Grid.CellValueChangedEventArgs) Handles tvApuntesModelo.CellValueChanged
        Try
            Dim dt As apuntesmodelo = e.Row
            Dim Columna As String = e.Column.FieldName.ToLower
            Select Case Columna
                Case "numerocuenta"

                    Dim NumeroCuenta As String = CType(dt.NumeroCuenta, String).NothingAVacio

                    If NumeroCuenta.Contains(".") Then

                        ' The dot becomes enough zeros to bring the number to eight characters.
                        ' For example, "43.1" has length 4, so the dot is replaced by five zeros,
                        ' giving "43000001". A value of ten or more characters makes the pad width
                        ' negative, and PadRight then throws an exception that the Catch reports.
                        NumeroCuenta = NumeroCuenta.Replace(".", "0".PadRight(9 - NumeroCuenta.Length, "0"c)).Acortar(8)
                        dt.NumeroCuenta = NumeroCuenta
                        ' The row is refreshed so the grid shows the rewritten number.
                        Me.gcApuntesModelos.RefreshRow(Me.tvApuntesModelo.FocusedRowHandle)

                    End If
            End Select
        Catch ex As Exception
            ErrorNoControladoAp(Me, ex)
            DXMessageBox.Show(ex.Message, "Error")
        End Try
    End Sub

    Private Sub BtCuenta_DefaultButtonClick(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles btCuenta.DefaultButtonClick
        Try
            Dim dxw As dxwCuentas

            ' A row left with a validation error is cancelled first, so that focus can move to
            ' another row or a new one.
            If Me.tvApuntesModelo.HasValidationError Then
                Me.tvApuntesModelo.CancelRowEdit()
            End If
            Dim dtc As asientosmodelos = DataContext

            If Me.gcApuntesModelos.CurrentItem Is Nothing Then
                Me.tvApuntesModelo.AddNewRow()
            End If


            If Me.tvApuntesModelo.ActiveEditor Is Nothing Then
                Me.Dispatcher.BeginInvoke(New Action(Sub()
                                                         Me.tvApuntesModelo.ShowEditor()
                                                     End Sub), System.Windows.Threading.DispatcherPriority.Render)
            End If

            ' Accounts are offered for the fiscal year with the latest FechaInicio. First throws
            ' if no year exists.
            Dim Ejercicio As Integer = bd.ejercicioscontables.OrderByDescending(Function(x) x.FechaInicio).First.idEjercicio

            dxw = New dxwCuentas(bd, Ejercicio)


            If dxw.ShowDialog Then
                ' Read after the dialog closes, so it is whichever row has focus at that moment.
                Dim dt As apuntesmodelo = gcApuntesModelos.CurrentItem

                Dim laCuenta As cuentas = bd.cuentas.First(Function(x) x.idCuenta = dxw.idCuenta)
                dt.NumeroCuenta = laCuenta.NumeroCuenta
                ' The editor value is set for the same reason as in the concept handler, so
                ' PostEditor does not restore the old number.
                If Me.tvApuntesModelo.ActiveEditor IsNot Nothing Then Me.tvApuntesModelo.ActiveEditor.EditValue = laCuenta.NumeroCuenta
                Me.tvApuntesModelo.PostEditor()

                Me.gcApuntesModelos.RefreshRow(Me.tvApuntesModelo.FocusedRowHandle)
                Me.tvApuntesModelo.MoveNextCell()
            End If
        Catch ex As Exception
            ErrorNoControladoAp(Me, ex)
            DXMessageBox.Show(ex.Message, "Error")
        End Try
    End Sub

End Class
