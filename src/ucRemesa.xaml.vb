' Shows one remittance and its receipts in a panel user control, reading from the entity context
' that ObtieneBD creates. ObtieneBD must therefore run before EstableceDCPrincipal,
' EstableceDataContextSecundarios or ObtienePermisos, since each of them reads bd.
' EstableceDCPrincipal either builds a new remesas or loads the one matching _idRemesa, binds its
' recibos to the grid and makes it the DataContext. Links open the linked journal entry, write the
' stored file to a temporary path and open it, or open a receipt. After a save, the held id is
' refreshed.
Imports System.Windows
Imports bdGestionSeltefen
Imports tsWPF

Public Class ucRemesa
    Inherits tsUserControl

    Private bd As gestionseltefenEntities
    Friend _idRemesa As Integer?
    Private ra As remesas

    Sub New(Optional idRemesa As Integer? = Nothing)
        InitializeComponent()
        _idRemesa = idRemesa
    End Sub

    Public Overrides ReadOnly Property idRegistroAplicacionActual As String
        Get
            ' In the Nuevo state the record has no id yet, so a fixed key is used; otherwise the
            ' key is built from the bound record's idRemesa, so id 15 gives "Remesa.15".
            If Estado = tsWPF.Comun.EstadosAplicacion.Nuevo Then
                Return "Remesa.Nueva"
            Else
                Return "Remesa." & CType(Me.DataContext, remesas).idRemesa.ToString
            End If
        End Get
    End Property

    Public Overrides ReadOnly Property DescripcionRegistro As String
        Get
            Return "Remesa"
        End Get
    End Property

    Public Overrides ReadOnly Property NombreTablaBase As String
        Get
            Return "remesas"
        End Get
    End Property

    Public Overrides Sub EstableceTitulo()
        Me.docpanel.Caption = "Remesa"
    End Sub


    Public Overrides Sub Cargado()
    End Sub

    Public Overrides Function EstableceDCPrincipal(Optional Background As Boolean = False, Optional FuerzaNuevo As Boolean = False, Optional Refrescar As Boolean = False) As tsWPF.Comun.EstadosAplicacion
        Dim es As tsWPF.Comun.EstadosAplicacion
        ' FuerzaNuevo takes priority, so a new remittance is built even when an id is held.
        If FuerzaNuevo OrElse Not _idRemesa.HasValue Then
            ra = New remesas
            es = tsWPF.Comun.EstadosAplicacion.Nuevo
        Else
            Dim idRemesa As Integer = _idRemesa.Value
            ' First throws if no remittance has that id.
            ra = (From x In bd.remesas Where x.idRemesa = idRemesa).First
            es = tsWPF.Comun.EstadosAplicacion.Modificando
        End If
        Me.gcRecibos.ItemsSource = ra.recibos
        Me.DataContext = ra
        Return es
    End Function

    Private Sub hlAsiento_Click(sender As Object, e As RoutedEventArgs)
        ' Value throws when the remittance has no linked journal entry.
        Dim idAsiento As Integer = ra.idAsiento.Value
        AbrirAp(New ucDiario(idAsiento), OtrosParametros)
    End Sub

    Private Sub hlFichero_Click(sender As Object, e As RoutedEventArgs)
        Dim idFichero As Integer = ra.idFichero.Value
        Dim fic As bdGestionSeltefen.ficheros = (From x In bd.ficheros Where x.idFichero = idFichero).First
        ' Picks a name in the temporary folder that does not exist yet, keeping the stored file's
        ' base name and using the xml extension.
        Dim arc As String = tsl5.Utilidades.ObtieneFicheroNoExistente(RutaTemporal, System.IO.Path.GetFileNameWithoutExtension(fic.NombreFichero), "xml")
        IO.File.WriteAllBytes(arc, fic.Fichero)
        System.Diagnostics.Process.Start(arc)
    End Sub

    Public Overrides Function ObtieneBD() As Object
        bd = gestionseltefenEntities.NuevoContexto(False, False, True, Nothing, True, Nothing)
        Return bd
    End Function

    Public Overrides Function ObtienePermisos() As tsWPF.Permisos
        Dim pr As tsWPF.Permisos = Utilidades.ObtienePermisos(bd, "AP.ADMINISTRATIVOS", Utilidades.dsc.idUsuario)
        ' Whatever the shared permissions allow, this screen never deletes or creates remittances.
        pr.Eliminar = False
        pr.Nuevos = False
        Return pr
    End Function

    Private Sub ucRemesa_EstadoCambiado(EstadoAnterior As tsWPF.Comun.EstadosAplicacion, EstadoNuevo As tsWPF.Comun.EstadosAplicacion) Handles Me.EstadoCambiado
        Select Case EstadoNuevo
            Case tsWPF.Comun.EstadosAplicacion.Modificando
                Dim f As remesas = Me.DataContext
        End Select
    End Sub

    Private Sub ucRemesa_ValidarControl(sender As Object, e As DevExpress.Xpf.Editors.ValidationEventArgs, ByRef ErrorValidacion As ErrorValidacion, ByRef ValorOriginalCambiado As Object) Handles Me.ValidarControl
        Dim propTS As PropiedadesTS = sender.parent.propiedadests
    End Sub

    Private Sub ucRemesa_DespuesGuardar(sender As Object, e As DevExpress.Xpf.Bars.ItemClickEventArgs, OpcionGuardado As Integer) Handles Me.DespuesGuardar
        Dim f As remesas = Me.DataContext
        ' Holding the saved id makes a later EstableceDCPrincipal reload this record instead of
        ' building a new one.
        _idRemesa = f.idRemesa
    End Sub

    Public Overrides Sub EstableceDataContextSecundarios(Optional Background As Boolean = False)
        Me.cbTipoRemesa.ItemsSource = (From x In bd.enumeraciones Where x.gruposenumeraciones.Grupo = "TIPREM" Order By x.Descripcion).ToList
    End Sub

    Private Sub ucRemesa_Enlazar(Celda As DevExpress.Xpf.Grid.EditGridCellData, Defecto As Boolean) Handles Me.Enlazar
        ' Lowercasing the field name makes the match case-insensitive.
        Select Case Celda.Column.FieldName.ToLower
            Case "codigorecibo"
                Dim idRecibo As Integer = CType(Me.gcRecibos.CurrentItem, bdGestionSeltefen.recibos).idRecibo
                AbrirAp(New ucRecibo(idRecibo, Nothing, Nothing), "")
        End Select
    End Sub

End Class
