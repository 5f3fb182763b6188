' A list screen for departments that plugs into the tsUserControl base by overriding its hooks for
' title, table name, context creation, permissions and main data loading. The bd field is assigned
' only by ObtieneBD, so that call must come before any load or permission lookup. Searching turns
' the box text into a Dynamic LINQ filter over the listed text fields and retries failed queries.
' The New button and the grid link both open a ucDepartamento editor, the link passing the
' selected department's id.
Imports tsWPF
Imports bdGestionSeltefen
Imports System.Linq.Dynamic
Imports System.Windows
Public Class ucDepartamentos
    Inherits tsUserControl
    Private bd As gestionseltefenEntities

    ''' <summary>
    ''' No numeric fields are searched, so only the text fields below take part in the filter.
    ''' </summary>
    Private _CamposBusquedaNumericos As String() = New String() {}
    Private _CamposBusquedaAlfabeticos As String() = New String() {"usuarios.Nombre",
                                                                   "Descripcion"}
    Public Overrides ReadOnly Property idRegistroAplicacionActual As String
        Get
            Return "Departamentos"
        End Get
    End Property
    Public Overrides ReadOnly Property DescripcionRegistro As String
        Get
            Return "Departamentos"
        End Get
    End Property

    Public Overrides ReadOnly Property NombreTablaBase As String
        Get
            Return "departamentos"
        End Get
    End Property

    Public Overrides Sub EstableceDataContextSecundarios(Optional Background As Boolean = False)
    End Sub

    Public Overrides Sub EstableceTitulo()
        docpanel.Caption = "Departamentos"
    End Sub

    Public Overrides Sub Cargado()
    End Sub


    Public Overrides Function EstableceDCPrincipal(Optional Background As Boolean = False, Optional FuerzaNuevo As Boolean = False, Optional Refrescar As Boolean = False) As Comun.EstadosAplicacion
        ' A call with both flags False runs no query but still reports the editing state.
        If Background Or Refrescar Then
            ' Async Sub with no Await, so this returns before the list is loaded.
            ObtieneDepartamentosAsync(bd, Background)
        End If
        Return Comun.EstadosAplicacion.EnModificacion

    End Function

    Public Function ObtieneDepartamentos(ByRef DataContext As Object, BackGround As Boolean, TextoBusqueda As String) As List(Of bdGestionSeltefen.departamentos)
        Dim qr As New List(Of bdGestionSeltefen.departamentos)
        Dim args = New Object(0) {}
        Dim intentos As Integer = 0
        ' Up to four attempts in total, one after another with no pause; after the fourth failure
        ' the error is passed on to the caller.
        While True
            Try
                ' Search text that was only spaces arrives empty after Trim and loads the whole
                ' table.
                If TextoBusqueda <> "" Then
                    Dim ExpresionBusqueda = tsWPF.Utilidades.Varias.GeneraExpresionBusqueda(TextoBusqueda, _CamposBusquedaNumericos, _CamposBusquedaAlfabeticos, Nothing, Nothing, "and")
                    qr = bd.departamentos.Where(ExpresionBusqueda, args).ToList
                Else
                    qr = bd.departamentos.ToList
                End If
                ' Leaves the retry loop on the first successful query.
                Exit While
            Catch ex As Exception
                intentos = intentos + 1
                If intentos > 3 Then
                    Throw
                End If
            End Try
        End While
        Return qr
    End Function

    Public Overrides Function ObtieneBD() As Object
        ' Each call creates a new context and replaces the one held by the field.
        bd = gestionseltefenEntities.NuevoContexto
        Return bd
    End Function

    Public Overrides Function ObtienePermisos() As tsWPF.Permisos
        ' Permissions are looked up under the "AP.CALIDAD" key for the current user.
        Return bdGestionSeltefen.Utilidades.ObtienePermisos(bd, "AP.CALIDAD", bdGestionSeltefen.Utilidades.dsc.idUsuario)
    End Function


    Private Sub ucDepartamentos_BotonNuevoPulsado() Handles Me.BotonNuevoPulsado
        FuncionesDinamicas.AbrirAp(New ucDepartamento, "")
    End Sub

    Private Sub ucDepartamentos_Enlazar(Celda As DevExpress.Xpf.Grid.EditGridCellData, Defecto As Boolean) Handles Me.Enlazar
        ' Uses the first selected row, so at least one row must be selected when the link fires.
        Dim idDepartamento As Integer = CType(gc.SelectedItems(0), bdGestionSeltefen.departamentos).idDepartamentos
        FuncionesDinamicas.AbrirAp(New ucDepartamento(idDepartamento), "")
    End Sub

    Private Sub BtBuscar_Click(sender As Object, e As RoutedEventArgs)
        ' The search button takes the foreground path, showing the splash while the query runs.
        ObtieneDepartamentosAsync(bd, False)
    End Sub
End Class
