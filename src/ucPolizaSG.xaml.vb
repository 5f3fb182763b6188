Imports System.Windows.Controls

Partial Public Class ucPolizaSG
    Inherits tsWPF.tsUserControl

    Private tbAlerta As TextBlock

    Private bd As bdGestionSeltefen.gestionseltefenEntities
    Private _idPolizaSuplemento As Nullable(Of Integer)
    Private _idPoliza As Nullable(Of Integer)

    ''' <summary>
    ''' Registro de log con el que se abre la póliza.
    ''' </summary>
    Friend _idLog As Nullable(Of Integer)

    Private ra As bdGestionSeltefen.polizassg

    Friend WithEvents deFechaBaja As Global.DevExpress.Xpf.Editors.DateEdit

    Friend WithEvents cbcompania As Global.DevExpress.Xpf.Editors.ComboBoxEdit

    Friend WithEvents deFechaRecepcionCia As Global.DevExpress.Xpf.Editors.DateEdit

    Friend WithEvents cbDuracion As Global.DevExpress.Xpf.Editors.ComboBoxEdit

    Friend WithEvents cbCausaBaja As Global.DevExpress.Xpf.Editors.ComboBoxEdit

    Friend WithEvents cbAgente As Global.DevExpress.Xpf.Grid.LookUp.LookUpEdit

    Friend WithEvents btBuscarAgente As Global.DevExpress.Xpf.Editors.ButtonInfo

    Friend WithEvents teNumeroPoliza As Global.DevExpress.Xpf.Editors.TextEdit

    Friend WithEvents cbRamo As Global.DevExpress.Xpf.Grid.LookUp.LookUpEdit

    Friend WithEvents cbSubAgente As Global.DevExpress.Xpf.Grid.LookUp.LookUpEdit

    Friend WithEvents btQuitarSubAgente As Global.DevExpress.Xpf.Editors.ButtonInfo

    Friend WithEvents btBuscarSubAgente As Global.DevExpress.Xpf.Editors.ButtonInfo

    Friend WithEvents teDescripcionSuplemento As Global.DevExpress.Xpf.Editors.TextEdit

    Friend WithEvents ceRechazoSuplento As Global.DevExpress.Xpf.Editors.CheckEdit

    Friend WithEvents cbTipoPago As Global.DevExpress.Xpf.Editors.ComboBoxEdit

    Friend WithEvents cbTipoCobro As Global.DevExpress.Xpf.Editors.ComboBoxEdit

    Friend WithEvents teCifTomador As Global.DevExpress.Xpf.Editors.TextEdit

    Friend WithEvents beCodigoPostalTomador As Global.DevExpress.Xpf.Editors.ButtonEdit

    Friend WithEvents btAñadirCodigoPostalTomador As Global.DevExpress.Xpf.Editors.ButtonInfo

    Friend WithEvents btCancelarCodigoPostalTomador As Global.DevExpress.Xpf.Editors.ButtonInfo

    Friend WithEvents tbProvinciaTomador As Global.DevExpress.Xpf.Editors.TextEdit

    Friend WithEvents tbEmailTomador As Global.DevExpress.Xpf.Editors.TextEdit

    Friend WithEvents ceConductorHabitual As Global.tsWPF.tsLayoutItem

    Friend WithEvents cePropietario As Global.tsWPF.tsLayoutItem

    Friend WithEvents tbRazonSocialTomador As Global.DevExpress.Xpf.Editors.TextEdit

    Friend WithEvents tbDomicilioTomador As Global.DevExpress.Xpf.Editors.TextEdit

    Friend WithEvents tbTelefonoTomador1 As Global.DevExpress.Xpf.Editors.TextEdit

    Friend WithEvents ceEsPagador As Global.tsWPF.tsLayoutItem

    Friend WithEvents cbSexo As Global.DevExpress.Xpf.Editors.ComboBoxEdit

    Friend WithEvents tbPoblacionTomador As Global.DevExpress.Xpf.Editors.TextEdit

    Friend WithEvents tbTelefonoTomador2 As Global.DevExpress.Xpf.Editors.TextEdit

    Friend WithEvents ceConductorOcasional As Global.tsWPF.tsLayoutItem

    Friend WithEvents gcAsegurados As Global.tsWPF.tsGridControl

    Friend WithEvents tvAsegurados As Global.tsWPF.tsTableView

    Friend WithEvents gcTel1 As Global.tsWPF.tsGridColumn

    Friend WithEvents gcTel2 As Global.tsWPF.tsGridColumn

    Friend WithEvents gcEmail As Global.tsWPF.tsGridColumn

    Friend WithEvents gcRecibos As Global.tsWPF.tsGridControl

    Friend WithEvents tvRecibos As Global.tsWPF.tsTableView

    Friend WithEvents tiDocumentos As Global.DevExpress.Xpf.Core.DXTabItem

    Friend WithEvents gcDocumentos As Global.tsWPF.tsGridControl

    Friend WithEvents tvDocumentos As Global.tsWPF.tsTableView

    Friend WithEvents cbTipoDocumento As Global.DevExpress.Xpf.Editors.Settings.ComboBoxEditSettings

    Friend WithEvents btFichero As Global.DevExpress.Xpf.Editors.Settings.ButtonEditSettings

    Friend WithEvents gcSuplementos As Global.tsWPF.tsGridControl

    Friend WithEvents tvSuplementos As Global.tsWPF.tsTableView

    Friend WithEvents gcCpoTom As Global.tsWPF.tsGridColumn

    Friend WithEvents gcDirTom As Global.tsWPF.tsGridColumn

    Friend WithEvents gcPobTom As Global.tsWPF.tsGridColumn

    Friend WithEvents gcProTom As Global.tsWPF.tsGridColumn

    Friend WithEvents gcFNTom As Global.tsWPF.tsGridColumn

    Friend WithEvents gcEdadTom As Global.tsWPF.tsGridColumn

    Friend WithEvents gcIBAN As Global.tsWPF.tsGridColumn

    Friend WithEvents gcGestiones As Global.tsWPF.tsGridControl

    Friend WithEvents tvGestiones As Global.tsWPF.tsTableView

    Friend WithEvents cbTipoGestion As Global.DevExpress.Xpf.Editors.Settings.ComboBoxEditSettings

    Friend WithEvents gcSiniestros As Global.tsWPF.tsGridControl

    Friend WithEvents gcOtrasPolizassg As Global.tsWPF.tsGridControl

    Friend WithEvents tvPolizas As Global.tsWPF.tsTableView

    Friend WithEvents gcLogs As Global.tsWPF.tsGridControl

    Friend WithEvents tvLogs As Global.tsWPF.tsTableView

    ''' <summary>
    ''' The ids are stored before InitializeComponent, so anything that runs while the components
    ''' load already sees them. idPoliza is nullable, and both optional arguments default to
    ''' Nothing.
    ''' </summary>
    Public Sub New(idPoliza As Nullable(Of Integer), Optional idPolizaSuplemento As Nullable(Of Integer) = Nothing, Optional idLog As Nullable(Of Integer) = Nothing)
        MyBase.New()
        _idPolizaSuplemento = idPolizaSuplemento
        _idPoliza = idPoliza
        _idLog = idLog
        ' Llamada necesaria para el diseñador.
        InitializeComponent()

    End Sub 'New

    ''' <summary>
    ''' This key names the open record. It depends on Estado and, for a saved policy, on the
    ''' idPoliza of the DataContext.
    ''' </summary>
    Public Overrides ReadOnly Property idRegistroAplicacionActual As String
        Get
            ' A new record returns one fixed key and never reads the DataContext, which may not
            ' hold a saved policy yet.
            If Estado = tsWPF.Comun.EstadosAplicacion.Nuevo Then
                Return "Poliza.Nuevo"
            Else
                ' The log suffix is added only when the screen was opened with a log entry. The
                ' same policy opened from a log and opened directly therefore gives two different
                ' keys.
                If _idLog.HasValue Then
                    ' DataContext must already be a polizassg here. DirectCast throws if it is
                    ' another type, and a Nothing DataContext fails on the idPoliza access. For
                    ' example, idPoliza 42 with _idLog 7 gives "PolizaSG.42 R.C.:7".
                    Return "PolizaSG." & DirectCast(Me.DataContext, bdGestionSeltefen.polizassg).idPoliza.ToString & " R.C.:" & _idLog.ToString
                Else
                    ' Without a log entry the key is just the prefix and the id, for example
                    ' "PolizaSG.42".
                    Return "PolizaSG." & DirectCast(Me.DataContext, bdGestionSeltefen.polizassg).idPoliza.ToString
                End If

            End If

        End Get
    End Property

    Public Overrides ReadOnly Property DescripcionRegistro As String
        Get
            Return "Pólizas S.G."

        End Get
    End Property

    Public Overrides ReadOnly Property NombreTablaBase() As String
        Get
            ' This is the name of the base table for the record, the same name as the polizassg
            ' entity type used for the DataContext.
            Return "polizassg"

        End Get
    End Property


    Private GuardadoIniciado As Boolean

End Class
