' Shows a read-only, searchable grid of EIAC claims from the vf_siniestros_eiac_extendidos view,
' and opens related forms from it. ObtieneBD must run first, because it creates the shared context
' bd that the permission lookup and every query use. A search button click, or a refresh through
' EstableceDCPrincipal, goes to ObtieneSiniestrosEIACAsync. That method reads the filter controls,
' runs ObtieneSiniestrosEIAC either on a worker thread or under a splash screen, and puts the list
' into the grid. Clicking linked cells opens the claim, policy or EIAC form for the current row.
Imports System.Collections.Generic
Imports System.Data.Entity
Imports System.Linq
Imports System.Linq.Dynamic
Imports bdGestionSeltefen
Imports tsWPF

Public Class ucSiniestrosEiac
    Inherits tsUserControl

    '**************************************************************************************
    '  PROPIEDADES COMUNES A CUALQUIER APLICACIÓN QUE SE VAYA A DEFINIR EN GESTION SELTEFEN
    '**************************************************************************************

    'Código del registro de la tabla permisos para esta aplicación (para obtener sus permisos)
    Public Overrides ReadOnly Property idRegistroAplicacionActual As String
        Get
            Return "siniestros_eiac"
        End Get
    End Property

    'Nombre que identifica a la aplicación el los mensajes que se muestran.
    Public Overrides ReadOnly Property DescripcionRegistro As String
        Get
            Return "Siniestros EIAC"
        End Get
    End Property

    '************************************************************
    'PROPIEDADES/METODOS OBLIGATORIAS DE IMPLEMENTAR POR CUALQUIER APLICACIÓN
    '************************************************************

    Dim bd As gestionseltefenEntities

    'Nombre del DataSet principal que contiene esta aplicación
    Public Overrides ReadOnly Property NombreTablaBase As String
        Get
            Return "vf_siniestros_eiac_extendidos"
        End Get
    End Property

    Public Overrides Sub EstableceDataContextSecundarios(Optional ByVal Background As Boolean = False)
        'Nada que cargar

    End Sub

    'Pone el titulo personalizado al panel que contiene esta vista
    'El tìtulo es obligatorio
    Public Overrides Sub EstableceTitulo()
        docpanel.Caption = "Siniestros EIAC"
    End Sub

    Public Overrides Sub Cargado()
        HabilitarRefresco = True
    End Sub

    'Presionación del botón Nuevo de la botonera principal
    Private Sub Nuevo() Handles Me.BotonNuevoPulsado
        ' Unlike the grid links and the single-result search, which pass an existing
        ' idSiniestroEIAC, this passes no id.
        Dim ap As New ucSiniestroEIAC(Nothing, Nothing, Nothing)

        FuncionesDinamicas.AbrirAp(ap, "")
    End Sub

    'Para estableceer todas las tablas dentro de un create de una entidad
    'para evitar las excepciones al "cerrar" el contexto de DataBase
    Public Overrides Function EstableceDCPrincipal(Optional ByVal Background As Boolean = False,
            Optional ByVal FuerzaNuevo As Boolean = False, Optional ByVal Refrescar As Boolean = False) As Comun.EstadosAplicacion
        Try


            ' A background refresh only runs when the grid already holds data, so the user's first
            ' search is not triggered from here. For example, Background=True with an empty grid
            ' and Refrescar=False runs no query.
            If (Background AndAlso gc.ItemsSource IsNot Nothing) Or Refrescar Then

                ' The Async Sub call is not awaited, so NORMAL is returned before the data
                ' arrives. Errors inside it are handled by that method's own Catch.
                ObtieneSiniestrosEIACAsync(bd, Background, Refrescar)
            End If
        Catch ex As Exception
            If DevExpress.Xpf.Core.DXSplashScreen.IsActive Then DevExpress.Xpf.Core.DXSplashScreen.Close()
            DevExpress.Xpf.Core.DXMessageBox.Show(ex.Message, "Error")
        End Try

        Return Comun.EstadosAplicacion.NORMAL


    End Function

    'Obtienen el dataContext principal
    Public Overrides Function ObtieneBD() As Object

        ' The context is kept in the bd field and shared by ObtienePermisos and
        ' ObtieneSiniestrosEIAC, so this must run before either of them.
        bd = gestionseltefenEntities.NuevoContexto(False, False, True, Nothing, True, Nothing)

        Return (bd)

    End Function

    'Obtiene los permisos para esta opción del menú
    Public Overrides Function ObtienePermisos() As tsWPF.Permisos
        Dim p As tsWPF.Permisos


        ' Permissions come from the "AP.SINIESTROS-SG" record rather than from
        ' idRegistroAplicacionActual.
        p = bdGestionSeltefen.Utilidades.ObtienePermisos(bd, "AP.SINIESTROS-SG", bdGestionSeltefen.Utilidades.dsc.idUsuario)

        'Anulamos el permiso de borrado
        p.Eliminar = False
        ' Clearing modify and new as well leaves the list as view-only through the standard
        ' buttons.
        p.Modificar = False
        p.Nuevos = False

        Return (p)

    End Function

    ''' <summary>
    ''' Composes the whole IQueryable (search text, dates, Seltefen filter) before ToList, so the
    ''' filters run as a single database query.
    ''' </summary>
    Public Function ObtieneSiniestrosEIAC(ByRef DataContext As Object, ByVal BackGround As Boolean, ByVal FechaInicio As Nullable(Of Date), ByVal FechaFin As Nullable(Of Date), ByVal SoloSeltefen As Boolean, ByVal TextoBusqueda As String) As List(Of vf_siniestros_eiac_extendidos)
        Dim reintentos As Integer
        Dim siniestrosEIAC As New List(Of vf_siniestros_eiac_extendidos)
        Dim resultados As IQueryable(Of vf_siniestros_eiac_extendidos)
        Dim hoy As Date

        hoy = bdGestionSeltefen.Utilidades.AhoraMysql(bd).Date

        reintentos = 0

        Do
            Try

                'Obtenemos los registros
                If TextoBusqueda <> "" Then
                    Dim valores(0) As Object
                    Dim expresion As String
                    ' The search text becomes a dynamic LINQ expression over idSiniestro as a
                    ' number and over NumeroPoliza and descripcionActividad as text, with terms
                    ' joined by "and". valores is a one-element array passed as its parameters.
                    expresion = tsWPF.Utilidades.Varias.GeneraExpresionBusqueda(TextoBusqueda, _CamposBusquedaNumericos, _CamposBusquedaAlfabeticos, Nothing, Nothing, "and")

                    resultados = bd.vf_siniestros_eiac_extendidos.Where(expresion, valores)
                Else
                    resultados = bd.vf_siniestros_eiac_extendidos.AsQueryable
                End If

                If FechaInicio.HasValue Then
                    Dim fi As Date
                    fi = FechaInicio.Value.Date
                    fi = New Date(fi.Year, fi.Month, fi.Day, 0, 0, 0)
                    resultados = resultados.Where(Function(x) x.FechaDeclaracion >= fi)
                End If

                If FechaFin.HasValue Then
                    Dim ff As Date
                    ff = FechaFin.Value.Date
                    ' Moving the end date to 23:59:59 keeps the whole last day. For example,
                    ' FechaFin of the 5th at 14:30 becomes the 5th at 23:59:59, so a claim
                    ' declared at 18:00 that day is still included.
                    ff = New Date(ff.Year, ff.Month, ff.Day, 23, 59, 59)
                    resultados = resultados.Where(Function(x) x.FechaDeclaracion <= ff)
                End If


                ' Keeps only EIAC rows that are linked to an internal claim.
                If SoloSeltefen Then resultados = resultados.Where(Function(x) x.idSiniestro.HasValue)


                ' The query executes here, so database errors reach the retry Catch. AsNoTracking
                ' stops the shared context from accumulating entities across repeated searches.
                siniestrosEIAC = resultados.AsNoTracking.ToList

                Exit Do

            Catch ex As Exception
                ' The first attempt plus three retries makes four tries in all. After the fourth
                ' consecutive failure the error is passed on to the caller.
                reintentos += 1
                If reintentos > 3 Then
                    Throw
                End If

            End Try
        Loop

        Return (siniestrosEIAC)

    End Function

#Region "Variables globales"

    Private Sub btBuscar_Click(sender As Object, e As Windows.RoutedEventArgs) Handles btBuscar.Click
        ' A manual search runs in the foreground, so it shows the splash screen and may open a
        ' single match directly.
        ObtieneSiniestrosEIACAsync(bd, False, False)
    End Sub

#End Region

#Region "Búsquedas"

    ''' <summary>
    ''' These field lists tell GeneraExpresionBusqueda which columns the search text is matched
    ''' against, split by numeric and text type.
    ''' </summary>
    Private _CamposBusquedaNumericos As String() = New String() {"idSiniestro"}
    Private _CamposBusquedaAlfabeticos As String() = New String() {"NumeroPoliza", "descripcionActividad"}


#End Region

    Private Sub ucSiniestrosEIAC_Loaded(sender As Object, e As Windows.RoutedEventArgs) Handles Me.Loaded
        ' Selecting the text and focusing the box lets the user type a new search straight away.
        teBusqueda.SelectAll()
        teBusqueda.Focus()
    End Sub

    Private Sub ucSiniestrosEIAC_Enlazar(Celda As DevExpress.Xpf.Grid.EditGridCellData, Defecto As Boolean) Handles Me.Enlazar
        Dim SiniestroEIAC As vf_siniestros_eiac_extendidos

        'Obtenemos el siniestro EIAC
        SiniestroEIAC = gc.CurrentItem

        ' Lower-casing the field name makes the match independent of the column's case. Claim and
        ' policy forms open only when the row has that link, while the EIAC id is always passed.
        Select Case Celda.Column.FieldName.ToLower
            Case "idsiniestro"
                If SiniestroEIAC.idSiniestro.HasValue Then
                    Dim Siniestro As ucSiniestro
                    Siniestro = New ucSiniestro(CInt(SiniestroEIAC.idSiniestro), Nothing)
                    FuncionesDinamicas.AbrirAp(Siniestro, "")
                End If

            Case "numeropoliza"
                If SiniestroEIAC.idPoliza.HasValue Then
                    Dim Poliza As ucPolizaSG
                    Poliza = New ucPolizaSG(CInt(SiniestroEIAC.idPoliza), Nothing, Nothing)
                    FuncionesDinamicas.AbrirAp(Poliza, "")
                End If

            Case "idsiniestroeiac"
                Dim SiniestroEIAC2 As ucSiniestroEIAC
                SiniestroEIAC2 = New ucSiniestroEIAC(SiniestroEIAC.idSiniestroEIAC, Nothing, Nothing)
                FuncionesDinamicas.AbrirAp(SiniestroEIAC2, "")

            Case Else
        End Select


    End Sub


    ''' <summary>
    ''' Control values are read before Task.Run, because WPF controls cannot be touched from the
    ''' worker thread. In background mode the query runs on the thread pool with no splash and no
    ''' auto-open. Otherwise it runs on the UI thread under the splash screen.
    ''' </summary>
    Public Async Sub ObtieneSiniestrosEIACAsync(ByVal bd As gestionseltefenEntities, ByVal Background As Boolean, ByVal Refrescar As Boolean)

        Dim SiniestrosEIAC As New List(Of vf_siniestros_eiac_extendidos)
        Dim FechaInicio As Nullable(Of Date) = Nothing
        Dim FechaFin As Nullable(Of Date) = Nothing
        Dim soloseltefen As Nullable(Of Boolean)
        Dim TextoBusqueda As String

        Try

            If teFechaInicio.EditValue IsNot Nothing Then FechaInicio = CType(teFechaInicio.EditValue, Nullable(Of Date))
            If teFechaFin.EditValue IsNot Nothing Then FechaFin = CType(teFechaFin.EditValue, Nullable(Of Date))
            soloseltefen = cbSoloSeltefen.IsChecked
            TextoBusqueda = teBusqueda.Text.Trim

            ' Blocks input while the query runs. The Finally block re-enables the container even
            ' on error.
            ContenedorAplicacion.IsEnabled = False

            If Background Then

                Await Task.Run(
                Sub()


                    ' After the Await, execution resumes on the UI thread, which lets the grid
                    ' assignment below run safely.
                    SiniestrosEIAC = ObtieneSiniestrosEIAC(bd, Background, FechaInicio, FechaFin, soloseltefen.Value, TextoBusqueda)


                End Sub
            )

            Else


                If Not DevExpress.Xpf.Core.DXSplashScreen.IsActive Then
                    DevExpress.Xpf.Core.DXSplashScreen.Show(Of SplashScreenJalberen)(Windows.WindowStartupLocation.CenterScreen, Nothing, DevExpress.Xpf.Core.SplashScreenClosingMode.Default)
                End If

                DevExpress.Xpf.Core.DXSplashScreen.SetState("Buscando Siniestros EIAC ...")
                SiniestrosEIAC = ObtieneSiniestrosEIAC(bd, Background, FechaInicio, FechaFin, soloseltefen.Value, TextoBusqueda)

                ' A manual search with exactly one match opens that EIAC form directly, and the
                ' list is still shown. Refreshes skip this so they do not pop up forms.
                If SiniestrosEIAC.Count = 1 And Refrescar = False Then
                    Dim idSiniestroEIAC As Integer

                    idSiniestroEIAC = SiniestrosEIAC.First().idSiniestroEIAC
                    Dim Siniestro As ucSiniestroEIAC = New ucSiniestroEIAC(idSiniestroEIAC, Nothing, Nothing)
                    FuncionesDinamicas.AbrirAp(Siniestro, "")
                End If

            End If

            ' The grid and the DataContext both get the new list. If the query fails, the earlier
            ' results stay in place.
            gc.ItemsSource = SiniestrosEIAC

            DataContext = SiniestrosEIAC

        Catch ex As Exception
            If DevExpress.Xpf.Core.DXSplashScreen.IsActive Then DevExpress.Xpf.Core.DXSplashScreen.Close()
            DevExpress.Xpf.Core.DXMessageBox.Show(ex.Message, "Error")
        Finally
            ContenedorAplicacion.IsEnabled = True
            ' The splash screen is also closed here on success, not only in the Catch.
            If DevExpress.Xpf.Core.DXSplashScreen.IsActive Then
                DevExpress.Xpf.Core.DXSplashScreen.Close()
            End If
        End Try

    End Sub

End Class
