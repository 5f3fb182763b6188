' Shows every row of the cajas table in the grid and opens a ucCaja editor for either the selected
' row or a new one. ObtieneBD creates the entity context and keeps it in bd, which
' EstableceDCPrincipal and ObtienePermisos then read, so it has to run before either of them. Both
' the Enlazar event and the new button hand off to AbrirAp with the same OtrosParametros.
Imports System.Data.Entity

Imports DevExpress.Data
Imports DevExpress.Xpo
Imports DevExpress.Xpf.Windows
Imports DevExpress.Xpf.Grid
Imports DevExpress.Xpf.Core
Imports DevExpress.Xpf.Printing
Imports DevExpress.Xpf.Bars

Imports tsWPF
Imports tsWPF.Servicios
Imports tsWPF.Comun
Imports tsWPF.Converter

Imports bdGestionSeltefen
Imports DevExpress.XtraPrinting

Partial Public Class ucCajas
    Inherits tsUserControl

    Private DatacontextEstablecido As Boolean
    ''' <summary>
    ''' Assigned only in ObtieneBD, so it stays Nothing until that method has run.
    ''' </summary>
    Private bd As GestionSeltefenEntities

    Public Sub New()
        InitializeComponent()
    End Sub

    Public Overrides Sub Cargado()
    End Sub

    Public Overrides Function EstableceDCPrincipal(Optional ByVal Background As Boolean = False, Optional ByVal FuerzaNuevo As Boolean = False, Optional ByVal Refrescar As Boolean = False) As EstadosAplicacion
        ' ToList loads all cajas rows at once, so the grid holds a snapshot that does not reflect
        ' later changes until this method runs again.
        Me.gc.ItemsSource = bd.cajas.ToList
        Return EstadosAplicacion.PorGuardar
    End Function

    Public Overrides Sub EstableceDataContextSecundarios(Optional ByVal Background As Boolean = False)
    End Sub

    Public Overrides Sub EstableceTitulo()
        Me.docpanel.Caption = "Cajas"
    End Sub

    Public Overrides ReadOnly Property idRegistroAplicacionActual As String
        Get
            Return "Cajas"
        End Get
    End Property

    Public Overrides ReadOnly Property NombreTablaBase As String
        Get
            Return "cajas"
        End Get
    End Property

    Public Overrides ReadOnly Property DescripcionRegistro As String
        Get
            Return "Caja"
        End Get
    End Property

    Public Overrides Function ObtieneBD() As Object
        bd = bdGestionSeltefen.GestionSeltefenEntities.NuevoContexto(False, False, True, Nothing, True, Nothing)
        Return bd
    End Function

    Public Overrides Function ObtienePermisos() As tsWPF.Permisos
        ' Permissions are looked up under the shared AP.ADMINISTRATIVOS key for the logged-in
        ' user, not under a key specific to cajas.
        Return Utilidades.ObtienePermisos(bd, "AP.ADMINISTRATIVOS", Utilidades.dsc.idUsuario)
    End Function

    '' ********************************************************************************************************************
    '' ********************************************************************************************************************
    '' Eventos
    '' ********************************************************************************************************************
    Private Sub ap_Enlazar(Celda As DevExpress.Xpf.Grid.EditGridCellData, Defecto As Boolean) Handles Me.Enlazar
        ' With no current row, caja is Nothing and reading idCaja throws.
        Dim caja As cajas = (Me.gc.CurrentItem)
        Dim idcaja As Integer = caja.idCaja
        AbrirAp(New ucCaja(idcaja), Me.OtrosParametros)
    End Sub

    Private Sub ucCajas_BotonNuevoPulsado() Handles Me.BotonNuevoPulsado
        ' Passes Nothing instead of an id, which is the only difference from the Enlazar path.
        AbrirAp(New ucCaja(Nothing), OtrosParametros)
    End Sub
End Class
