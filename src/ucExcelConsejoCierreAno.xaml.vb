' Hosted control that sets the year editor to the current year and offers one container action
' labelled "GENERAR EXCEL". ObtieneBD stores a new context in bd, and ObtienePermisos reads that
' field, so ObtieneBD must run first or the permission lookup gets Nothing. Permissions come from
' the "AP.SEG-GENERALES" key with deleting and creating records switched off.
Imports DevExpress.Xpf.Docking
Imports DevExpress.Xpf.Editors
Imports DevExpress.Xpf.Printing
Imports DevExpress.XtraExport.Implementations
Imports DevExpress.XtraReports.UI
Imports GestionSeltefen.ExcelConsejoEIAC
Imports Microsoft.Win32
Imports System.ComponentModel
Imports tsWPF.Comun

Partial Public Class ucExcelConsejoCierreAno
    Inherits tsWPF.tsUserControl
    ''' <summary>
    ''' Assigned only in ObtieneBD and read by ObtienePermisos.
    ''' </summary>
    Private bd As bdGestionSeltefen.gestionseltefenEntities

    Sub New()
        InitializeComponent()
    End Sub

    Public Overrides ReadOnly Property idRegistroAplicacionActual As String
        Get
            Return "ExcelConsejo Cierre"
        End Get
    End Property

    Public Overrides ReadOnly Property DescripcionRegistro As String
        Get
            Return "Excel Consejo Cierre"
        End Get
    End Property

    Public Overrides ReadOnly Property NombreTablaBase As String
        Get
            Return ""
        End Get
    End Property

    Public Overrides Sub EstableceDataContextSecundarios(Optional Background As Boolean = False)

    End Sub

    Public Overrides Sub EstableceTitulo()
        Me.docPanel.Caption = "Agente"
    End Sub

    Public Overrides Sub Cargado()
    End Sub

    Public Overrides Function EstableceDCPrincipal(Optional Background As Boolean = False, Optional FuerzaNuevo As Boolean = False, Optional Refrescar As Boolean = False) As EstadosAplicacion
        ' Runs on every call, so a refresh resets any year the user typed.
        Me.teAño.EditValue = Date.Now.Year
        Dim pAcciones As New List(Of tsWPF.Accion)
        pAcciones.Add(New tsWPF.Accion() With {.idAccion = 1, .Descripcion = "GENERAR EXCEL"})

        ContenedorAplicacion.cbAcciones.ItemsSource = pAcciones
        ' First cannot fail here because the list was just given its single item; idAccion 1
        ' becomes the preselected action.
        ContenedorAplicacion.beAcciones.EditValue = pAcciones.First.idAccion
        Return EstadosAplicacion.SinModificar
    End Function

    Public Overrides Function ObtieneBD() As Object
        ' Each call builds a fresh context and replaces whatever bd held before.
        bd = bdGestionSeltefen.gestionseltefenEntities.NuevoContexto(False, False, True, Nothing, True, Nothing)
        Return bd
    End Function
    Public Overrides Function ObtienePermisos() As tsWPF.Permisos
        Dim Perm As tsWPF.Permisos = bdGestionSeltefen.Utilidades.ObtienePermisos(bd, "AP.SEG-GENERALES", bdGestionSeltefen.Utilidades.dsc.idUsuario)
        ' Whatever the lookup granted, deleting and adding records are forced off.
        Perm.Eliminar = False
        Perm.Nuevos = False

        Return Perm
    End Function

End Class
