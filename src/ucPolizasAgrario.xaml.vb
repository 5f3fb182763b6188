' Lists agricultural insurance policies from the vf_polagrextendidas view in a grid, with
' free-text and date-range filtering, and offers related reports and file imports through an
' actions combo. ObtieneBD creates the shared entity context bd that the query, the permission
' checks and the import actions all read, so it must be assigned before any of them run. Cargado
' builds the grid columns from the entity type, EstableceDCPrincipal fills the actions list once
' and may trigger a reload, and ObtienePolizasAgrario builds and runs the filtered query.
' Activating a row opens the single-policy editor for that row's id.
Imports bdGestionSeltefen
Imports System.Data.Entity
Imports System.Linq.Dynamic
Imports tsWPF.Utilidades
Imports System.Linq.Expressions
Imports tsWPF

Partial Public Class ucPolizasAgrario
    Inherits tsUserControl

    Private bd As gestionseltefenEntities
    ''' <summary>
    ''' Fields that the free-text search matches as text; the numeric list below holds fields
    ''' compared as numbers. Both lists are handed to GeneraExpresionBusqueda.
    ''' </summary>
    Private _CamposBusquedaAlfabeticos() As String = {"referenciaHP", "poliza", "PlanLineaDescripcion", "PlanLinea", "Agente", "Compania", "Tomador", "CIFTomador", "Asegurado", "CIFAsegurado", "CodigoAgente"}
    Private _CamposBusquedaNumericos() As String = {"anoContable", "idPolizaAgrario"}

    Public Sub New()
        InitializeComponent()
    End Sub
    Public Overrides ReadOnly Property idRegistroAplicacionActual As String
        Get
            Return "PolizasAgrarios"
        End Get
    End Property
    Public Overrides ReadOnly Property DescripcionRegistro As String
        Get
            Return "Póliza Agrario"
        End Get
    End Property

    Public Overrides ReadOnly Property NombreTablaBase As String
        Get
            Return "vf_polagrextendidas"
        End Get
    End Property
    Public Overrides Sub EstableceDataContextSecundarios(Optional Background As Boolean = False)

    End Sub

    Public Overrides Sub EstableceTitulo()
        docpanel.Caption = "Pólizas Agrarios"
    End Sub
    Public Overrides Sub Cargado()
        Dim tPolizas As Type = GetType(vf_polagrextendidas)
        gcPolizasAgrario.AgregaTodosCampos(tPolizas, False, True)
        HabilitarRefresco = False
    End Sub

    ''' <summary>
    ''' The query is built in stages: an optional dynamic text filter, then lower and upper bounds
    ''' on fechaPoliza, then a sort with the newest first and ties broken by poliza descending.
    ''' Nothing reaches the database until ToList. Any exception restarts the whole attempt without
    ''' delay, and the fourth consecutive failure is rethrown wrapping the original, so there are at
    ''' most four attempts.
    ''' </summary>
    Public Function ObtienePolizasAgrario(FechaInicio As Date?, FechaFin As Date?, TextoBusqueda As String) As List(Of vf_polagrextendidas)
        Dim ListaPolizas As List(Of vf_polagrextendidas) = Nothing
        Dim _intentos As Integer = 0
        While True
            Try
                Dim PolizasAgrario As IQueryable(Of vf_polagrextendidas) = Nothing
                ' VB compares Nothing as equal to an empty string, so both Nothing and "" skip the
                ' text filter and query the whole view.
                If TextoBusqueda <> "" Then
                    Dim valor(0) As Object
                    Dim where = GeneraExpresionBusqueda(TextoBusqueda, _CamposBusquedaNumericos, Nothing, _CamposBusquedaAlfabeticos, Nothing, valor, Nothing, "and")
                    ' valor supplies the positional parameters that the generated where string
                    ' refers to.
                    PolizasAgrario = DynamicQueryable.Where(bd.vf_polagrextendidas, where, valor)
                Else
                    PolizasAgrario = bd.vf_polagrextendidas.AsQueryable
                End If

                ' Both date bounds are inclusive. For example, a start of 1 Jan and an end of 31
                ' Jan keep a policy dated 31 Jan at midnight, but exclude a later time on 31 Jan
                ' if fechaPoliza carries a time.
                If FechaInicio IsNot Nothing AndAlso FechaInicio IsNot Nothing Then
                    PolizasAgrario = PolizasAgrario.Where(Function(x) x.fechaPoliza >= FechaInicio.Value)
                End If

                If FechaFin IsNot Nothing AndAlso FechaFin IsNot Nothing Then
                    PolizasAgrario = PolizasAgrario.Where(Function(x) x.fechaPoliza <= FechaFin.Value)
                End If

                ListaPolizas = PolizasAgrario.OrderByDescending(Function(x) x.fechaPoliza).ThenByDescending(Function(x) x.poliza).ToList
                Exit While
            Catch ex As Exception
                _intentos += 1
                If _intentos > 3 Then
                    Throw New Exception(ex.Message, ex)
                End If
            End Try
        End While
        Return ListaPolizas
    End Function

    Public Overrides Function EstableceDCPrincipal(Optional Background As Boolean = False, Optional FuerzaNuevo As Boolean = False, Optional Refrescar As Boolean = False) As Comun.EstadosAplicacion

        ' And binds tighter than Or here, so a reload happens when Refrescar is set, or when
        ' running in the background and the grid already has data.
        If Background AndAlso gcPolizasAgrario.ItemsSource IsNot Nothing Or Refrescar Then
            ObtienePolizasAgrarioAsync(bd, Background)
        End If

        ' The actions list is built only once per container; later calls leave it unchanged even
        ' if permissions change.
        If ContenedorAplicacion.cbAcciones.ItemsSource Is Nothing Then
            Dim AccionesPolizas As New List(Of tsWPF.Accion)
            ' These idAccion values must match the Select Case in ucPolizasAgrario_EjecutarAccion. List
            ' order is display order, not id order.
            AccionesPolizas.Add(New tsWPF.Accion With {.idAccion = 1, .Descripcion = "INFORME AGRARIO ANTIGUO GUIVICRES18"})
            AccionesPolizas.Add(New tsWPF.Accion With {.idAccion = 2, .Descripcion = "LISTADO PÓLIZAS AGENTE AGRARIO"})
            AccionesPolizas.Add(New tsWPF.Accion With {.idAccion = 6, .Descripcion = "LISTADO PÓLIZAS AGENTE AGRARIO POR PLAN"})
            AccionesPolizas.Add(New tsWPF.Accion With {.idAccion = 3, .Descripcion = "CARTERA AGRARIO"})
            AccionesPolizas.Add(New tsWPF.Accion With {.idAccion = 4, .Descripcion = "INCORPORA FICHERO POLIZAS CASER"})
            ' Action 5 is offered only to users with consult rights on AP.CONTABILIDAD.
            If bdGestionSeltefen.Utilidades.ObtienePermisos(bd, "AP.CONTABILIDAD", bdGestionSeltefen.Utilidades.dsc.idUsuario).Consultar Then
                AccionesPolizas.Add(New tsWPF.Accion With {.idAccion = 5, .Descripcion = "INCORPORA FICHERO COMISIONES CASER"})
            End If
            ContenedorAplicacion.cbAcciones.ItemsSource = AccionesPolizas

            If AccionesPolizas.Count > 0 Then
                ' This preselects the first listed action, which is id 1.
                ContenedorAplicacion.beAcciones.EditValue = AccionesPolizas.First.idAccion
            End If
        End If

        Return Comun.EstadosAplicacion.Edicion
    End Function

    Public Overrides Function ObtieneBD() As Object
        bd = gestionseltefenEntities.NuevoContexto(False, False, True, Nothing, True, Nothing)
        Return bd
    End Function

    Public Overrides Function ObtienePermisos() As tsWPF.Permisos
        ' Rights come from AP.SEG-AGRARIOS, but deleting and creating are always switched off,
        ' whatever the user's profile allows.
        Dim per As tsWPF.Permisos = bdGestionSeltefen.Utilidades.ObtienePermisos(bd, "AP.SEG-AGRARIOS", bdGestionSeltefen.Utilidades.dsc.idUsuario)
        per.Eliminar = False
        per.Nuevos = False
        Return per
    End Function

    Private Sub ucPolizasAgrario_Enlazar(Celda As DevExpress.Xpf.Grid.EditGridCellData, Defecto As Boolean) Handles Me.Enlazar
        ' CurrentItem is late-bound, so idPolizaAgrario is read by name from the focused row.
        Dim idPolizaAgrario As Integer = gcPolizasAgrario.CurrentItem.idPolizaAgrario
        AbrirAp(New ucPolizaAgrario(idPolizaAgrario), "")
    End Sub
    Private Sub BtBuscar_Click(sender As Object, e As Windows.RoutedEventArgs)
        ObtienePolizasAgrarioAsync(bd, False)
    End Sub

    Private Sub ucPolizasAgrario_Loaded(sender As Object, e As Windows.RoutedEventArgs) Handles Me.Loaded
        teBusqueda.SelectAll()
        HabilitarRefresco = True
    End Sub
    Private Sub ucPolizasAgrario_EjecutarAccion(sender As Object, e As DevExpress.Xpf.Bars.ItemClickEventArgs, idAccion As Integer) Handles Me.EjecutarAccion
        Try
            ' An id with no matching case does nothing, but any open splash screen is still
            ' closed.
            Select Case idAccion
                Case 1
                    AbrirAp(New ucInformeAgrario, "")
                Case 2
                    AbrirAp(New ucListadoPolAgrAge, "")
                Case 3
                    AbrirAp(New ucCarteraAgr, "")
                Case 4
                    IncorporaPolizaAgrarios(bd)
                Case 5
                    IncorporaComisionAgrarios(bd)
                Case 6
                    AbrirAp(New GestionSeltefen.ucListadoPolAgrAgePlan, "")
            End Select
            If DevExpress.Xpf.Core.DXSplashScreen.IsActive Then
                DevExpress.Xpf.Core.DXSplashScreen.Close()
            End If
        Catch ex As Exception
            ' Failures are reported through ErrorNoControladoAp, then the splash screen is closed
            ' before the error message box appears.
            ErrorNoControladoAp(Me, ex)
            If DevExpress.Xpf.Core.DXSplashScreen.IsActive Then
                DevExpress.Xpf.Core.DXSplashScreen.Close()
            End If
            DevExpress.Xpf.Core.DXMessageBox.Show(ex.Message, "Error")
        End Try
    End Sub
End Class
