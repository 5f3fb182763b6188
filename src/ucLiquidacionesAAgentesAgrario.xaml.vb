' Lists historicocomisiones records in a DevExpress grid, optionally filtered by the text in the
' search box. EstableceDCPrincipal and the search button both go through
' ObtieneLiquidacionesAgentesAgrarioAsync. That method runs the synchronous query either on a
' worker task or on the UI thread behind a splash screen, then binds the resulting list to the
' grid and the DataContext. The entity context bd is assigned only in ObtieneBD, so the permission
' lookup and every query rely on ObtieneBD having been called first.
Imports System.Windows
Imports System.Windows.Controls
Imports bdGestionSeltefen
Imports tsWPF
Imports tsWPF.Utilidades
Imports DevExpress.Xpf.Grid
Imports DevExpress.Xpf.Core
Imports System.Linq.Dynamic
Imports System.Threading.Tasks

Public Class ucLiquidacionesAAgentesAgrario


    Inherits tsUserControl
#Region "DECLARACIONES"

    Dim bd As gestionseltefenEntities
    ''' <summary>
    ''' Handed to GeneraExpresionBusqueda as its list of numeric search fields, with ReferenciaHP as
    ''' the text field.
    ''' </summary>
    Dim _CamposBusquedaNumericos As String() = {"idLiquidacionAgente"}
#End Region

    Public Overloads Overrides ReadOnly Property idRegistroAplicacionActual As String
        Get
            Return "LiquidacionesAAgentesAgrario"
        End Get
    End Property

    Public Overloads Overrides ReadOnly Property DescripcionRegistro As String
        Get
            Return "Liquidaciones A Agentes Agrario"
        End Get
    End Property

    Public Overrides ReadOnly Property NombreTablaBase As String
        Get
            Return "historicocomisiones"
        End Get
    End Property

    Public Overloads Overrides Sub EstableceDataContextSecundarios(Optional Background As Boolean = False)
    End Sub

    Public Overloads Overrides Sub EstableceTitulo()
        docpanel.Caption = "Liquidaciones A Agentes Agrario"
    End Sub

    Public Overloads Overrides Sub Cargado()
    End Sub

    ''' <summary>
    ''' A query runs only when Background or Refrescar is set. The load is started without awaiting,
    ''' so EnModoEdicion is returned before any results arrive, whatever their outcome.
    ''' </summary>
    Public Overloads Overrides Function EstableceDCPrincipal(Optional Background As Boolean = False, Optional FuerzaNuevo As Boolean = False, Optional Refrescar As Boolean = False) As Comun.EstadosAplicacion
        If Background Or Refrescar Then
            Me.ObtieneLiquidacionesAgentesAgrarioAsync(bd, Background)
        End If
        Return Comun.EstadosAplicacion.EnModoEdicion
    End Function

    Public Overloads Overrides Function ObtieneBD() As Object
        bd = gestionseltefenEntities.NuevoContexto()
        Return bd
    End Function

    Public Overloads Overrides Function ObtienePermisos() As tsWPF.Permisos
        Return bdGestionSeltefen.Utilidades.ObtienePermisos(bd, "AP.CONTABILIDAD", bdGestionSeltefen.Utilidades.dsc.idUsuario)
    End Function

    ''' <summary>
    ''' Empty search text loads the whole table. Otherwise the generated predicate string is applied
    ''' through System.Linq.Dynamic's string-based Where.
    ''' </summary>
    Function ObtieneLiquidacionesAgentesAgrario(ByRef DataContext As Object, BackGround As Boolean, TextoBusqueda As String) As List(Of historicocomisiones)

        Dim Intentos As Integer = 0
        Dim r As List(Of historicocomisiones) = New List(Of historicocomisiones)
Inicio:
        Try
            Dim lv As Object() = New Object(0) {}
            If TextoBusqueda <> "" Then
                Dim w As String = Varias.GeneraExpresionBusqueda(TextoBusqueda, Me._CamposBusquedaNumericos, Nothing, Nothing, {"ReferenciaHP"}, "and")
                r = bd.historicocomisiones.Where(w, lv).ToList()
            Else
                r = bd.historicocomisiones.ToList()
            End If


        Catch ex As Exception
            Intentos = Intentos + 1
            ' Four attempts in all: the first three failures jump back to Inicio, and the fourth
            ' rethrows the exception to the caller.
            If Intentos > 3 Then
                Throw
            Else
                ' Clears the legacy Err object before the retry from Inicio.
                Err.Clear()
                GoTo Inicio
            End If


        End Try

        Return r
    End Function

    Private Sub ucLiquidacionesAAgentesAgrario_Enlazar(Celda As EditGridCellData, Defecto As Boolean) Handles Me.Enlazar
        ' Reads the id of the first selected grid row.
        Dim idc As Integer = CType(gc.SelectedItems(0), historicocomisiones).idHistoricoComisiones
    End Sub

    Private Sub BtBuscar_Click(sender As Object, e As RoutedEventArgs)
        ObtieneLiquidacionesAgentesAgrarioAsync(bd, False)
    End Sub

    ''' <summary>
    ''' Declared Async Sub, so callers cannot await it, and any failure is reported here in a
    ''' message box. The search text is read on the UI thread before any worker starts. Finally
    ''' re-enables the container and closes any splash in both modes.
    ''' </summary>
    Public Async Sub ObtieneLiquidacionesAgentesAgrarioAsync(bd As gestionseltefenEntities, Background As Boolean)
        Try
            Dim r As List(Of historicocomisiones) = New List(Of historicocomisiones)
            Dim TextoBusqueda As String = teBusqueda.Text.Trim()
            If Background Then
                ContenedorAplicacion.IsEnabled = False
                ' After the Await, execution resumes on the UI thread, which is what allows the
                ' grid assignment below.
                Await Task.Run(Sub()
                                   r = ObtieneLiquidacionesAgentesAgrario(bd, Background, TextoBusqueda)
                               End Sub)
            Else
                ' Reuses a splash screen that is already open instead of showing a second one.
                If Not DXSplashScreen.IsActive Then DXSplashScreen.Show(Of SplashScreenJalberen)()
                DXSplashScreen.SetState("Buscando Liquidaciones a Agentes Agrario ...")
                r = ObtieneLiquidacionesAgentesAgrario(bd, Background, TextoBusqueda)
            End If
            gc.ItemsSource = r
            Me.DataContext = r
        Catch ex As Exception
            If DXSplashScreen.IsActive Then DXSplashScreen.Close()
            DXMessageBox.Show(ex.Message, "Error")
        Finally
            ContenedorAplicacion.IsEnabled = True
            If DXSplashScreen.IsActive Then DXSplashScreen.Close()
        End Try
    End Sub


End Class
