Imports bdGestionSeltefen
Imports tsWPF
Imports tsWPF.Comun

''' <summary>
''' Detail of one account (cuentas). Opened from ucCuentas, ucBalanceSumasYSaldos and ucEjercicioContable.
''' </summary>
Public Class ucCuenta
    Inherits tsUserControl

    Private bd As gestionseltefenEntities
    ''' <summary>
    ''' Nothing means a new account. After a save it holds the stored id, so the next
    ''' EstableceDCPrincipal reloads that record.
    ''' </summary>
    Friend _idCuenta As Integer?
    Private ra As cuentas

    Public Sub New(Optional idCuenta As Integer? = Nothing)
        InitializeComponent()
        _idCuenta = idCuenta
    End Sub

    Public Overrides ReadOnly Property idRegistroAplicacionActual As String
        Get
            If Estado = EstadosAplicacion.Nuevo Then Return "Cuenta.Nuevo"
            ' This casts DataContext, so EstableceDCPrincipal must already have set it.
            Return "Cuenta." & CType(DataContext, cuentas).idCuenta.ToString
        End Get
    End Property

    Public Overrides ReadOnly Property DescripcionRegistro As String
        Get
            Return "Cuenta"
        End Get
    End Property

    Public Overrides ReadOnly Property NombreTablaBase As String
        Get
            Return "cuentas"
        End Get
    End Property

    Public Overrides Sub EstableceDataContextSecundarios(Optional Background As Boolean = False)
        ' Accounting years are listed newest first, by start date.
        cbEjercicio.ItemsSource = bd.ejercicioscontables.OrderByDescending(Function(x) x.FechaInicio).ToList
    End Sub

    Public Overrides Sub EstableceTitulo()
        If Estado = EstadosAplicacion.Nuevo Then
            docpanel.Caption = "Cuenta Nueva"
            docpanel.Tag = "Cuenta.Nuevo"
        Else
            ' This reads ra, which EstableceDCPrincipal sets, so the title can only be built after
            ' it has run.
            docpanel.Caption = "Cuenta " & ra.NumeroCuenta
            docpanel.Tag = "Cuenta." & ra.idCuenta.ToString
        End If
    End Sub

    Public Overrides Sub Cargado()
        ' Registers ucCuentas as this screen's search screen.
        Tipo_ucControlBusqueda = GetType(ucCuentas)
    End Sub

    Public Overrides Function EstableceDCPrincipal(Optional Background As Boolean = False, Optional FuerzaNuevo As Boolean = False, Optional Refrescar As Boolean = False) As EstadosAplicacion
        Dim r As EstadosAplicacion
        ' FuerzaNuevo takes precedence over a stored id and always gives a blank account.
        If FuerzaNuevo OrElse Not _idCuenta.HasValue Then
            ra = New cuentas
            r = EstadosAplicacion.Nuevo
        Else
            Dim id As Integer = _idCuenta.Value
            ' First throws if no account has this id.
            ra = bd.cuentas.First(Function(x) x.idCuenta = id)
            r = EstadosAplicacion.Modificar
        End If
        DataContext = ra
        Return r
    End Function

    Public Overrides Function ObtieneBD() As Object
        bd = gestionseltefenEntities.NuevoContexto(False, False, True, Nothing, True, Nothing)
        Return bd
    End Function

    Public Overrides Function ObtienePermisos() As tsWPF.Permisos
        Dim p = bdGestionSeltefen.Utilidades.ObtienePermisos(bd, "AP.CONTABILIDAD", bdGestionSeltefen.Utilidades.dsc.idUsuario)
        p.Eliminar = False
        Return p
    End Function

    Private Sub uc_DespuesGuardar(sender As Object, e As DevExpress.Xpf.Bars.ItemClickEventArgs, OpcionGuardado As Integer) Handles Me.DespuesGuardar
        ' A new account has its id only after saving. Storing it here makes a later refresh load
        ' it in Modificar state instead of creating another blank account.
        _idCuenta = ra.idCuenta
    End Sub

End Class
