Imports System.Data.Objects
Imports DevExpress.Xpf.Editors
Imports tsWPF
Imports bdGestionSeltefen

Public Class ucLinea
    Inherits tsUserControl
    ''' <summary>
    ''' Only ObtieneBD assigns bd, so it must run before any of the loading methods below query it.
    ''' </summary>
    Dim bd As bdGestionSeltefen.gestionseltefenEntities
    'Variables que recibimos
    Friend _idLinea As Integer?
    'Propiedades obligatorias
    Public Sub New(Optional ByVal idLinea? As Integer = Nothing)
        ' Llamada necesaria para el diseñador.
        InitializeComponent()


        ' Agregue cualquier inicialización después de la llamada a InitializeComponent().
        _idLinea = idLinea
    End Sub
    Public Overrides ReadOnly Property idRegistroAplicacionActual As String
        Get
            Return "Linea"
        End Get
    End Property
    Public Overrides ReadOnly Property DescripcionRegistro As String
        Get
            Return "Linea"
        End Get
    End Property
    Public Overrides ReadOnly Property NombreTablaBase As String
        Get
            Return "planeslineas"
        End Get
    End Property
    Public Overrides Sub EstableceDataContextSecundarios(Optional ByVal Background As Boolean = False)
        'Detallamos los enlaces necesarios
        Dim l As planeslineas = DataContext

        ' The group list holds only the enumeraciones whose group is "GRU", and it is requeried on
        ' every call.
        Me.cbGrupoLinea.ItemsSource = (From x In bd.enumeraciones Where x.gruposenumeraciones.Grupo = "GRU").ToList
    End Sub
    Public Overrides Sub EstableceTitulo()
        'Establecemos el título de la ventana, si por cualquier razón se cambia en función del contenido cargado, se puede hacer aquí.
        docpanel.Caption = "Plan Linea"
    End Sub
    Public Overrides Sub Cargado()
        'Código que se ejecutará tras la carga (y visualización) del contenido
    End Sub
    Public Overrides Function EstableceDCPrincipal(Optional ByVal Background As Boolean = False, Optional ByVal FuerzaNuevo As Boolean = False, Optional ByVal Refrescar As Boolean = False) As Comun.EstadosAplicacion
        'Aquí cargaríamos el registro a partir del Key y devolveríamos el estado de la aplicación visualización/Edición o nuevo ej:  modNegociar.estados.modificando   membresia.modificado (ultima comisión cerrada)
        Dim l As planeslineas
        Dim Estado As Comun.EstadosAplicacion
        ' FuerzaNuevo takes priority: a blank line is shown even when _idLinea holds a key. With
        ' no key, the screen always starts as a new line.
        If FuerzaNuevo OrElse Not _idLinea.HasValue Then
            l = New planeslineas
            Estado = Comun.EstadosAplicacion.Nuevo '-> Actua como nuevo
        Else
            Dim clave As New ClaveLinea
            clave.idPlanLineas = _idLinea.Value
            ' First throws when no line has this key, and there is no fallback to a new record.
            l = (From x In bd.planeslineas Where x.idPlanLineas = clave.idPlanLineas).First
            Estado = Comun.EstadosAplicacion.Modificando
        End If
        Me.DataContext = l

        Return Estado
    End Function

    Public Overrides Function ObtieneBD() As Object
        'Este codigo debe ir en cada contenedor al incio Modulo.Nuevo()
        bd = bdGestionSeltefen.gestionseltefenEntities.NuevoContexto(False, False, True, Nothing, True, Nothing)
        Return bd
    End Function


    Public Overrides Function ObtienePermisos() As tsWPF.Permisos
        'Este codigo debe ir en cada contenedor al incio Modulo.Nuevo()
        Dim p = Utilidades.ObtienePermisos(bd, "AP.SEG-AGRARIOS", Utilidades.dsc.idUsuario)
        'cambiar si se requiere
        p.Eliminar = False
        ' Eliminar was forced to False above, so this screen never deletes, even when the user's
        ' permissions allow it.
        Return p
    End Function


    Private Sub ucLinea_EstadoCambiado(ByVal EstadoAnterior As tsWPF.Comun.EstadosAplicacion, ByVal EstadoNuevo As tsWPF.Comun.EstadosAplicacion) Handles Me.EstadoCambiado
        Select Case EstadoNuevo
            Case tsWPF.Comun.EstadosAplicacion.Modificando
                Dim l As planeslineas = DataContext

        End Select

    End Sub

    Private Sub ucLinea_ValidarControl(ByVal sender As Object, ByVal e As DevExpress.Xpf.Editors.ValidationEventArgs, ByRef ErrorValidacion As tsWPF.ErrorValidacion, ByRef ValorOriginalCambiado As Object) Handles Me.ValidarControl

    End Sub

    Private Sub ucLinea_DespuesGuardar(ByVal sender As Object, ByVal e As DevExpress.Xpf.Bars.ItemClickEventArgs, ByVal OpcionGuardado As Integer) Handles Me.DespuesGuardar
        'Si estamos creado uno nuevo, lo informamos, el estado del contenedor cambiará de modo automático entre modificando-modificando nuevo
        Dim p As planeslineas = DataContext
        ' Storing the key of a newly saved line means a later reload without FuerzaNuevo fetches
        ' that saved row instead of starting a blank one.
        _idLinea = p.idPlanLineas

    End Sub

    Friend NotInheritable Class ClaveLinea
        Public idPlanLineas As Integer
    End Class
End Class
