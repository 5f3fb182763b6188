Imports System.IO
Imports bdGestionSeltefen
Imports tsWPF
Imports tsWPF.Comun

''' <summary>
''' Detail of one stored process (procesos): the Accion tags or, when Accion is empty, the VB
''' source file that ucProcesos compiles and runs.
''' </summary>
Public Class ucProceso
    Inherits tsUserControl

    ''' <summary>
    ''' Edits one procesos record and binds it as the DataContext, either a new record or the one
    ''' whose idProceso equals _idProceso. The bd field stays empty until ObtieneBD creates the
    ''' context, and EstableceDCPrincipal, EstableceDataContextSecundarios and ObtienePermisos all
    ''' read it. The file button stores the chosen file's name, bytes and time on the record's
    ''' ficheros. After a save, _idProceso takes the stored id.
    ''' </summary>
    Private bd As gestionseltefenEntities
    Friend _idProceso As Integer?
    Private ra As procesos

    Public Sub New(Optional idProceso As Integer? = Nothing)
        InitializeComponent()
        _idProceso = idProceso
    End Sub

    Public Overrides ReadOnly Property idRegistroAplicacionActual As String
        Get
            If Estado = EstadosAplicacion.Nuevo Then Return "Proceso.Nuevo"
            ' The cast relies on EstableceDCPrincipal having already set DataContext to a
            ' procesos.
            Return "Proceso." & CType(DataContext, procesos).idProceso.ToString
        End Get
    End Property

    Public Overrides ReadOnly Property DescripcionRegistro As String
        Get
            Return "Proceso"
        End Get
    End Property

    Public Overrides ReadOnly Property NombreTablaBase As String
        Get
            Return "procesos"
        End Get
    End Property

    Public Overrides Sub EstableceDataContextSecundarios(Optional Background As Boolean = False)
        cbGrupo.ItemsSource = bd.enumeraciones.OrderBy(Function(x) x.Descripcion).ToList
        cbPermiso.ItemsSource = bd.permisos.ToList
    End Sub

    Public Overrides Sub EstableceTitulo()
        If Estado = EstadosAplicacion.Nuevo Then
            docpanel.Caption = "Proceso Nuevo"
            docpanel.Tag = "Proceso.Nuevo"
        Else
            docpanel.Caption = "Proceso " & ra.idProceso.ToString
            docpanel.Tag = "Proceso." & ra.idProceso.ToString
        End If
    End Sub

    Public Overrides Sub Cargado()
        Tipo_ucControlBusqueda = GetType(ucProcesos)
    End Sub

    Public Overrides Function EstableceDCPrincipal(Optional Background As Boolean = False, Optional FuerzaNuevo As Boolean = False, Optional Refrescar As Boolean = False) As EstadosAplicacion
        Dim r As EstadosAplicacion
        ' FuerzaNuevo takes precedence over a set id. For example, _idProceso = 5 with FuerzaNuevo
        ' gives a blank record in state Nuevo.
        If FuerzaNuevo OrElse Not _idProceso.HasValue Then
            ra = New procesos
            r = EstadosAplicacion.Nuevo
        Else
            Dim id As Integer = _idProceso.Value
            ' First throws when no row has this id.
            ra = bd.procesos.First(Function(x) x.idProceso = id)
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
        Return bdGestionSeltefen.Utilidades.ObtienePermisos(bd, "AP.ADMINISTRADOR", bdGestionSeltefen.Utilidades.dsc.idUsuario)
    End Function

    Private Sub BeFichero_DefaultButtonClick(sender As Object, e As Windows.RoutedEventArgs)
        ' The picker opens only while saving is enabled.
        If Not ContenedorAplicacion.btGuardar.IsEnabled Then Exit Sub
        Dim ofd As New Microsoft.Win32.OpenFileDialog With {.Filter = "Código VB (*.vb)|*.vb|Todos (*.*)|*.*"}
        If ofd.ShowDialog Then
            ' ficheros is created only the first time a file is attached, and later picks
            ' overwrite its fields.
            If ra.ficheros Is Nothing Then ra.ficheros = New ficheros
            ra.ficheros.NombreFichero = Path.GetFileName(ofd.FileName)
            ra.ficheros.Fichero = File.ReadAllBytes(ofd.FileName)
            ra.ficheros.Fecha = Now
        End If
    End Sub

    Private Sub uc_DespuesGuardar(sender As Object, e As DevExpress.Xpf.Bars.ItemClickEventArgs, OpcionGuardado As Integer) Handles Me.DespuesGuardar
        ' After a new record is saved, its assigned id is kept here, so the next
        ' EstableceDCPrincipal loads it in Modificar state instead of starting another new record.
        _idProceso = ra.idProceso
    End Sub

End Class
