' Edits one department together with its list of members. The constructor keeps an optional id,
' and EstableceDCPrincipal uses it either to load that department for modification or to create a
' blank one. The members grid is bound to the department's own member collection. The user combos
' are filled from the same context. After a save, the new id is kept, so later loads fetch the
' saved record. Permissions come from AP.CALIDAD.
Imports System.Windows
Imports tsWPF
Imports bdGestionSeltefen
Public Class ucDepartamento
    Inherits tsUserControl

    Dim bd As gestionseltefenEntities
    ''' <summary>
    ''' Nothing means the control works on a new department.
    ''' </summary>
    Friend _idDepartamento As Integer?
    Sub New(Optional idDepartamento? As Integer = Nothing)

        ' Llamada necesaria para el diseñador.
        InitializeComponent()
        _idDepartamento = idDepartamento

        ' Agregue cualquier inicialización después de la llamada a InitializeComponent().

    End Sub
    Overrides ReadOnly Property idRegistroAplicacionActual As String
        Get
            Return "Departamento"
        End Get
    End Property
    Overrides ReadOnly Property DescripcionRegistro As String
        Get
            Return "Departamento"
        End Get
    End Property
    Overrides ReadOnly Property NombreTablaBase As String
        Get
            Return "departamentos"
        End Get
    End Property

    Public Overrides Sub EstableceDataContextSecundarios(Optional Background As Boolean = False)

        ' Only users with a non-empty email are offered as responsible.
        cbResponsable.ItemsSource = bd.usuarios.Where(Function(x) x.email <> "").ToList
        ' Every enumeraciones row is offered, with no filter.
        cbPuesto.ItemsSource = bd.enumeraciones.ToList
        cbUsuario.ItemsSource = bd.usuarios.Where(Function(x) x.email <> "").ToList

    End Sub
    Overrides Sub EstableceTitulo()

        docpanel.Caption = "Departamento"
    End Sub
    Overrides Sub Cargado()
        ' Hides the search panel of the members view.
        tvMiembros.ShowSearchPanel(False)


    End Sub
    Overrides Function EstableceDCPrincipal(Optional Background As Boolean = False, Optional FuerzaNuevo As Boolean = False, Optional Refrescar As Boolean = False) As tsWPF.Comun.EstadosAplicacion

        Dim Resul As tsWPF.Comun.EstadosAplicacion
        Dim departamentos As departamentos
        ' FuerzaNuevo wins over a stored id, so a blank department is created even when
        ' _idDepartamento is set.
        If (FuerzaNuevo OrElse _idDepartamento Is Nothing) Then
            departamentos = New departamentos
            Resul = Comun.EstadosAplicacion.Nuevo
        Else
            ' First throws if no department has that id.
            departamentos = bd.departamentos.First(Function(X) X.idDepartamentos = _idDepartamento)
            Resul = EstadosAplicacion.Modificar
        End If
        DataContext = departamentos
        ' The grid shows the department's own departamentosmiembros collection, not a separate
        ' query.
        gcMiembros.ItemsSource = departamentos.departamentosmiembros
        Return Resul
    End Function
    Overrides Function ObtieneBD() As Object
        bd = gestionseltefenEntities.NuevoContexto(False, False, True, Nothing, True, Nothing)

        Return bd
    End Function
    Overrides Function ObtienePermisos() As tsWPF.Permisos
        Return Utilidades.ObtienePermisos(bd, "AP.CALIDAD", Utilidades.dsc.idUsuario)
    End Function

    Private Sub BtConcepto_DefaultButtonClick(sender As Object, e As RoutedEventArgs)

        Dim departamento As departamentos = Me.DataContext
        ' With no current row, a new one is added first, so there is always a member row to work
        ' on.
        If gcMiembros.CurrentItem Is Nothing Then
            tvMiembros.AddNewRow(False)
        End If
        Dim rec As departamentosmiembros = gcMiembros.CurrentItem

    End Sub

    Private Sub ucDepartamento_DespuesGuardar(sender As Object, e As DevExpress.Xpf.Bars.ItemClickEventArgs, OpcionGuardado As Integer) Handles Me.DespuesGuardar

        Dim departamentos As departamentos = Me.DataContext
        ' Keeps the saved id; for example, a new department saved as 12 sets _idDepartamento to
        ' 12, so the next EstableceDCPrincipal without FuerzaNuevo loads it as Modificar.
        _idDepartamento = departamentos.idDepartamentos
    End Sub

End Class
