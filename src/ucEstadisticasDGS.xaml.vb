' WPF user control for the "Estadisticas DGS" screen that gives its host base class a registry id,
' a description, a title and no base table, with empty hooks for secondary data contexts and
' loading.
Imports System.Windows.Controls

Partial Public Class ucEstadisticasDGS

    Inherits tsWPF.tsUserControl

#Region " Declaraciones "

    ''' <summary>
    ''' Entity context for the gestionseltefen database, kept beside the integer ids, company list
    ''' and integer list declared below.
    ''' </summary>
    Private bd As bdGestionSeltefen.gestionseltefenEntities
    Private idTRE As Integer
    Private idTREX As Integer
    Private idTRES As Integer
    Private idAgSevilla As Integer
    Private idAgAntequera As Integer
    Private idCobroCia As Integer
    Private lCias As List(Of bdGestionSeltefen.companias)

    Private RamosVida As List(Of Integer)


#End Region

    Public Sub New()
        InitializeComponent()
    End Sub

    Public Overrides ReadOnly Property idRegistroAplicacionActual As String
        Get
            Return "EstadisticasDGS"
        End Get
    End Property
    Public Overrides ReadOnly Property DescripcionRegistro As String
        Get
            Return "Estadisticas DGS"
        End Get
    End Property
    Public Overrides ReadOnly Property NombreTablaBase As String
        Get
            ' An empty string, since the control declares no base table.
            Return ""
        End Get
    End Property

    ''' <summary>
    ''' Empty, so no secondary data contexts are set, whether or not Background is passed.
    ''' </summary>
    Public Overrides Sub EstableceDataContextSecundarios(Optional Background As Boolean = False)

    End Sub

    Public Overrides Sub EstableceTitulo()
        docpanel.Caption = "Generar Estadísticas para la D.G.S."
    End Sub
    ''' <summary>
    ''' Empty, so loading the control runs nothing extra.
    ''' </summary>
    Public Overrides Sub Cargado()

    End Sub

End Class
