Imports System.IO
Imports bdGestionSeltefen
Imports tsWPF
Imports tsWPF.Comun

''' <summary>
''' Editor of one accounting report definition (informescontables): its Excel template and the
''' cells filled from account balances (celdasinformescontables / cuentasceldasinformescontables),
''' as read by ucEjercicioContable. Opened from ucInformesContables.
''' </summary>
Public Class ucInformeContables
    Inherits tsUserControl

    Private bd As gestionseltefenEntities
    ''' <summary>
    ''' Holds the id of the report to load. Nothing means a new report. After each save it takes the
    ''' stored id, so a later EstableceDCPrincipal reloads that record instead of starting a new
    ''' one.
    ''' </summary>
    Friend _idInforme As Integer?
    ''' <summary>
    ''' Holds the record bound as DataContext. EstableceTitulo and the file button read it, so
    ''' EstableceDCPrincipal must run before them.
    ''' </summary>
    Private ra As informescontables

    Public Sub New(Optional idInforme As Integer? = Nothing)
        InitializeComponent()
        _idInforme = idInforme
    End Sub

    Public Overrides ReadOnly Property idRegistroAplicacionActual As String
        Get
            If Estado = EstadosAplicacion.Nuevo Then Return "InformeContable.Nuevo"
            ' Casts DataContext, so it only works once EstableceDCPrincipal has assigned a record.
            Return "InformeContable." & CType(DataContext, informescontables).idInforme.ToString
        End Get
    End Property

    Public Overrides ReadOnly Property DescripcionRegistro As String
        Get
            Return "Informe Contable"
        End Get
    End Property

    Public Overrides ReadOnly Property NombreTablaBase As String
        Get
            Return "informescontables"
        End Get
    End Property

    Public Overrides Sub EstableceDataContextSecundarios(Optional Background As Boolean = False)
    End Sub

    Public Overrides Sub EstableceTitulo()
        If Estado = EstadosAplicacion.Nuevo Then
            docpanel.Caption = "Informe Contable Nuevo"
            docpanel.Tag = "InformeContable.Nuevo"
        Else
            docpanel.Caption = "Informe Contable " & ra.Codigo
            docpanel.Tag = "InformeContable." & ra.idInforme.ToString
        End If
    End Sub

    Public Overrides Sub Cargado()
        Tipo_ucControlBusqueda = GetType(ucInformesContables)
    End Sub

    ''' <summary>
    ''' FuerzaNuevo, or a missing id, gives a fresh unsaved record in state Nuevo. Otherwise the
    ''' record is loaded by id in state Modificar. First throws if that id no longer exists, and it
    ''' needs bd from ObtieneBD.
    ''' </summary>
    Public Overrides Function EstableceDCPrincipal(Optional Background As Boolean = False, Optional FuerzaNuevo As Boolean = False, Optional Refrescar As Boolean = False) As EstadosAplicacion
        Dim r As EstadosAplicacion
        If FuerzaNuevo OrElse Not _idInforme.HasValue Then
            ra = New informescontables
            r = EstadosAplicacion.Nuevo
        Else
            Dim id As Integer = _idInforme.Value
            ra = bd.informescontables.First(Function(x) x.idInforme = id)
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
        ' Deleting is switched off whatever the stored permissions allow.
        p.Eliminar = False
        Return p
    End Function

    Private Sub BeFichero_DefaultButtonClick(sender As Object, e As Windows.RoutedEventArgs)
        ' Replacing the template is allowed only while saving is enabled, so a read-only view
        ' cannot change the attached file.
        If Not ContenedorAplicacion.btGuardar.IsEnabled Then Exit Sub
        Dim ofd As New Microsoft.Win32.OpenFileDialog With {.Filter = "Fichero Excel (*.xlsx)|*.xlsx"}
        If ofd.ShowDialog Then
            ' An existing ficheros row is reused, so a new pick overwrites the earlier template.
            ' Its description copies the report's description as it is at that moment.
            If ra.ficheros Is Nothing Then ra.ficheros = New ficheros
            ra.ficheros.NombreFichero = Path.GetFileName(ofd.FileName)
            ra.ficheros.Descripcion = ra.Descripcion
            ' The whole workbook is read into memory and stored as bytes on the row.
            ra.ficheros.Fichero = File.ReadAllBytes(ofd.FileName)
            ra.ficheros.Fecha = Now
        End If
    End Sub

    Private Sub uc_DespuesGuardar(sender As Object, e As DevExpress.Xpf.Bars.ItemClickEventArgs, OpcionGuardado As Integer) Handles Me.DespuesGuardar
        ' After a first save this turns the editor from a new report into the stored one, e.g. id
        ' 7 makes the next load fetch report 7.
        _idInforme = ra.idInforme
    End Sub

End Class
