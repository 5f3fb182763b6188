' Shows a company's accounting years in a grid and opens a detail editor for a new year or for the
' selected one. ObtieneBD creates the database context that EstableceDCPrincipal, ObtienePermisos
' and the save check all read, so it has to run before them. The permissions granted under
' AP.CONTABILIDAD are passed on with the right to delete removed. Saving a new year is cancelled
' when the same company already has a year whose dates overlap it.
Imports System.Windows
Imports bdGestionSeltefen
Imports tsWPF
Public Class ucEjerciciosContables

    ''' <summary>
    ''' Assigned only in ObtieneBD; every other member reads it from there.
    ''' </summary>
    Dim bd As gestionseltefenEntities
    Public Sub New()
        ' Llamada necesaria para el diseñador.
        InitializeComponent()

        ' Agregue cualquier inicialización después de la llamada a InitializeComponent().

    End Sub
    Overrides Sub Cargado()
        ' Hides the container's status indicator while this list is shown.
        ContenedorAplicacion.siEstado.IsVisible = False
    End Sub

    Overrides Function EstableceDCPrincipal(Optional Background As Boolean = False, Optional FuerzaNuevo As Boolean = False, Optional Refrescar As Boolean = False) As tsWPF.Comun.EstadosAplicacion
        ' Loads every accounting year in one query and materialises it with ToList; the list
        ' always opens in view mode.
        gcEjercicios.ItemsSource = bd.ejercicioscontables.ToList
        Return EstadosAplicacion.Ver
    End Function
    Overrides Sub EstableceDataContextSecundarios(Optional Background As Boolean = False)
    End Sub
    Overrides Sub EstableceTitulo()
        ' With no dock panel the control sits directly in a window, as a picker, so the window
        ' title is set instead of a panel caption.
        If docpanel Is Nothing Then
            Dim win = Window.GetWindow(Me)
            win.Title = "Seleccione Ejercicio Contable"
        Else
            docpanel.Caption = "Ejercicios Contables"
        End If
    End Sub
    Overrides ReadOnly Property idRegistroAplicacionActual As String
        Get
            Return "EjerciciosContables"
        End Get
    End Property
    Overrides ReadOnly Property NombreTablaBase As String
        Get
            Return "ejercicioscontables"
        End Get
    End Property
    Overrides ReadOnly Property DescripcionRegistro As String
        Get
            Return "Ejercicios Contables"
        End Get
    End Property
    Overrides Function ObtieneBD() As Object
        bd = gestionseltefenEntities.NuevoContexto(False, False, True, Nothing, True, Nothing)
        Return bd
    End Function
    Overrides Function ObtienePermisos() As tsWPF.Permisos
        Dim resul = Utilidades.ObtienePermisos(bd, "AP.CONTABILIDAD", Utilidades.dsc.idUsuario)
        ' Deletion stays off even when the user's AP.CONTABILIDAD permissions allow it.
        resul.Eliminar = False
        Return resul
    End Function
    Private Sub Nuevo() Handles Me.BotonNuevoPulsado
        ' Passing Nothing as the id makes the editor start a new year.
        AbrirAp(New ucEjercicioContable(Nothing), "")
    End Sub

    Private Sub ap_Enlazar(ByVal Celda As DevExpress.Xpf.Grid.EditGridCellData, ByVal Defecto As Boolean) Handles Me.Enlazar
        ' The current grid row is read as an ejercicioscontables, and its idEjercicio tells the
        ' editor which year to load.
        Dim ejercicio As ejercicioscontables = gcEjercicios.CurrentItem
        AbrirAp(New ucEjercicioContable(ejercicio.idEjercicio), "")
    End Sub

    Private Sub ap_AntesGuardar(ByVal sender As Object, ByVal e As DevExpress.Xpf.Bars.ItemClickEventArgs, ByRef Cancelar As Boolean, ByRef MensajesError As System.Collections.Hashtable, ByVal OpcionGuardado As Integer) Handles Me.AntesGuardar
        Dim ejercicio As ejercicioscontables = Me.DataContext
        ' Only new years are checked; saving an existing year skips the overlap test.
        If Estado = Comun.EstadosAplicacion.Nuevo Then
            ' Another year of the same company clashes when its range overlaps the new range,
            ' ends included. For example, an existing year starting halfway through the
            ' new one is refused.
            If bd.ejercicioscontables.Any(Function(x) x.idEmpresa = ejercicio.idEmpresa AndAlso x.FechaInicio <= ejercicio.FechaFin AndAlso x.FechaFin >= ejercicio.FechaInicio) Then
                ' Cancelar is ByRef, so the caller sees the refusal and stops the save.
                Cancelar = True
            End If
        End If
    End Sub
End Class
