' Shows one company settlement record with its grid of receipts: either a new blank record or the
' one whose id was given to the constructor. The bd context field is assigned only in ObtieneBD,
' so that call must run before EstableceDCPrincipal loads an existing record or ObtienePermisos
' reads permissions. EstableceDCPrincipal sets DataContext and the receipts grid source. The
' title, the registry id and the link handlers all read the record back from DataContext. After a
' save, the record's id is kept so that later reloads fetch that record.
Imports System.Windows
Imports DevExpress.Xpf.Core
Imports bdGestionSeltefen
Imports tsWPF
Imports tsWPF.Comun

Public Class ucLiquidacionCompannias
    Inherits tsWPF.tsUserControl

    Dim bd As gestionseltefenEntities

    ''' <summary>
    ''' Id of the record to load; Nothing means a blank record is created on load.
    ''' </summary>
    Friend _idLiquidacionCompannia As System.Nullable(Of Integer)

    Sub New(Optional idLiquidacionCompannia As Integer? = Nothing)

        ' Llamada a InitializeComponent
        InitializeComponent()

        _idLiquidacionCompannia = idLiquidacionCompannia

    End Sub

    Public Overrides ReadOnly Property idRegistroAplicacionActual As String
        Get
            ' For an existing record the key is built from its id, so id 42 gives
            ' "LiquidacionCia.42". The cast needs DataContext to be already set to a settlement.
            If Estado = EstadosAplicacion.Nuevo Then
                Return "LiquidacionCia.Nuevo"
            Else
                Return "LiquidacionCia." & CType(DataContext, liquidacionescompanias).idLiquidacionCia
            End If
        End Get
    End Property

    Public Overrides ReadOnly Property DescripcionRegistro As String
        Get
            Return "Liquidación a Cía"
        End Get
    End Property

    Public Overrides ReadOnly Property NombreTablaBase As String
        Get
            Return "liquidacionescompanias"
        End Get
    End Property

    Public Overrides Sub EstableceDataContextSecundarios(Optional Background As Boolean = False)

    End Sub

    Public Overrides Sub EstableceTitulo()

        If Estado = EstadosAplicacion.Existe Then
            Dim registro As liquidacionescompanias = CType(DataContext, liquidacionescompanias)
            ' For id 7 the caption is "Liquidación a Cía 7", while the tag on the next line is
            ' "Liquidación a Cía.7", with a period instead of a space.
            docPanel.Caption = "Liquidación a Cía " & registro.idLiquidacionCia.ToString
            docPanel.Tag = "Liquidación a Cía." & registro.idLiquidacionCia.ToString
        Else
            docPanel.Caption = "Liquidación a Cía Nuevo"
            docPanel.Tag = "Liquidación a Cía.Nuevo"
        End If

    End Sub

    Public Overrides Sub Cargado()

        tvRecibos.ShowSearchPanel(False)

    End Sub
    Public Overrides Function EstableceDCPrincipal(Optional Background As Boolean = False, Optional FuerzaNuevo As Boolean = False, Optional Refrescar As Boolean = False) As EstadosAplicacion

        Dim resultado As EstadosAplicacion
        Dim registro As liquidacionescompanias
        ' FuerzaNuevo overrides a stored id and creates a blank record even when an id was given.
        If FuerzaNuevo OrElse Not _idLiquidacionCompannia.HasValue Then
            registro = New liquidacionescompanias
            resultado = EstadosAplicacion.Nuevo
        Else
            Dim idLiquidacionCompannia = _idLiquidacionCompannia.Value
            ' First throws when no settlement has this id, so the id must exist in bd.
            registro = (From X In bd.liquidacionescompanias Where X.idLiquidacionCia = idLiquidacionCompannia).First
            resultado = EstadosAplicacion.Existe
        End If

        DataContext = registro

        ' The grid edits the record's own receipts collection, so rows added there belong to this
        ' settlement.
        gcRecibos.ItemsSource = registro.liquidacionescompaniasrecibos

        Return resultado

    End Function

    Public Overrides Function ObtieneBD() As Object

        bd = gestionseltefenEntities.NuevoContexto

        Return bd

    End Function

    Public Overrides Function ObtienePermisos() As tsWPF.Permisos

        ' Rights come from the accounting area for the current user. Deleting and modifying are
        ' then switched off, whatever that area grants.
        Dim permisosComputados As tsWPF.Permisos = bdGestionSeltefen.Utilidades.ObtienePermisos(bd, "AP.CONTABILIDAD", bdGestionSeltefen.Utilidades.dsc.idUsuario)
        permisosComputados.Eliminar = False
        permisosComputados.Modificar = False
        ObtienePermisos = permisosComputados

    End Function

    Private Sub BtConcepto_DefaultButtonClick(sender As Object, e As RoutedEventArgs)


        Dim registro As liquidacionescompanias = DataContext

        ' Makes sure a current receipt row exists by adding one when the grid has none.
        If gcRecibos.CurrentItem Is Nothing Then
            tvRecibos.AddNewRow(False)
        End If

        Dim reciboLiquidCompanias As liquidacionescompaniasrecibos = gcRecibos.CurrentItem

    End Sub
    Private Sub apCL_Enlazar(Celda As DevExpress.Xpf.Grid.EditGridCellData, Defecto As Boolean) Handles MyBase.Enlazar

        ' Both links read the grid's current row rather than the clicked cell's row. The policy
        ' link opens the policy form with the receipt's idPoliza.
        Select Case Celda.Column.FieldName.ToLower

            Case "recibos.codigorecibo"

                Dim idRecibo As Integer = DirectCast(gcRecibos.CurrentItem, liquidacionescompaniasrecibos).idRecibo
                Dim ap As New ucRecibo(idRecibo, Nothing, Nothing)
                FuncionesDinamicas.AbrirAp(ap, "")

            Case "recibos.polizassg.numeropoliza"

                Dim idRecibo As Integer = DirectCast(gcRecibos.CurrentItem, liquidacionescompaniasrecibos).recibos.idPoliza
                Dim ap As New ucPolizaSG(idRecibo, Nothing, Nothing)
                FuncionesDinamicas.AbrirAp(ap, "")

        End Select

    End Sub

    ' Keeps the saved record's id, so a refresh reloads it, a new one included.
    Private Sub ucLiquidacionCompannias_GuardaId(sender As Object, e As DevExpress.Xpf.Bars.ItemClickEventArgs, OpcionGuardado As Integer) Handles Me.DespuesGuardar
        _idLiquidacionCompannia = CType(DataContext, liquidacionescompanias).idLiquidacionCia
    End Sub
End Class
