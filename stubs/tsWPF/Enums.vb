' Stand-in for tsWPF (the maker's WPF framework): its enumerations, settings records and the small plain data classes.
' No WPF type here except through Object, so the file stays loadable under Mono.
Namespace tsWPF
    Public Enum ModoContextoSavingChangesEnum
        Todos
        SoloModificados
    End Enum

    Public Enum ComportamientoGuardarEnum
        Normal
        ComportamientoEICAC
    End Enum

    Public Enum OperacionDiseñoEnum
        Obtener
        Guardar
        Nuevo
        Guardar_Como
        Eliminar
    End Enum

    ' The header-lines screens' names for the states of Comun.EstadosAplicacion, with the same values: their
    ' EstadoCambiado handlers take these for the ones the screen raises.
    Public Enum EstadosCablin
        Inicial = Comun.EstadosAplicacion.Inicial
        Nuevo = Comun.EstadosAplicacion.Nuevo
        Consulta = Comun.EstadosAplicacion.Consulta
        Cargado = Consulta
        Modificando = Consulta
    End Enum

    ' An entry of a screen's action or print-template list (cbAcciones / cbPlantillaAImprimir).
    Public Class Accion
        Public Property idAccion As Integer
        Public Property Descripcion As String
    End Class

    Public Class Plantilla
        Public Property idPlantilla As Integer
        Public Property Descripcion As String
    End Class

    ' A saved grid layout offered by the layout dialog.
    Public Class DiseñoGuardado
        Public Property idDiseño As Integer?
        Public Property Descripcion As String
        Public Property TodosLosUsuarios As Boolean
    End Class

    ' What a tsLayoutItem / tsGridControl knows of the field it edits.
    Public Class PropiedadesTS
        Private Shared _siguiente As Integer
        Public Property NombreCampo As String = ""
        Public Property NumeroObjeto As Integer = Threading.Interlocked.Increment(_siguiente)
        Public Property CabeceraImpresion As String
    End Class

    ' One validation error; Id is the key it is kept under in tsUserControl.ErroresValidacion.
    Public Class ErrorValidacion
        Public Property Id As String
        Public Property Control As Object
        Public Property Mensaje As String
        Public Property Excepcion As Exception
        Public Property Tipo As Object
        Public Sub New(Id As String, Control As Object, Mensaje As String, Excepcion As Exception, Tipo As Object)
            Me.Id = Id : Me.Control = Control : Me.Mensaje = Mensaje : Me.Excepcion = Excepcion : Me.Tipo = Tipo
        End Sub
        Public Overrides Function ToString() As String
            Return Mensaje
        End Function
    End Class

    ' The errors pending on a screen; Guardar refuses to save while any is left.
    Public Class ErroresValidacion
        Inherits Collections.ObjectModel.KeyedCollection(Of String, ErrorValidacion)
        Protected Overrides Function GetKeyForItem(item As ErrorValidacion) As String
            Return If(item.Id, "")
        End Function
        Public Sub AgregaError(ev As ErrorValidacion, Optional Control As Object = Nothing)
            If ev Is Nothing Then Return
            If Control IsNot Nothing Then ev.Control = Control
            EliminaError(ev.Id)
            Add(ev)
        End Sub
        Public Sub EliminaError(Id As String)
            If Id IsNot Nothing AndAlso Contains(Id) Then Remove(Id)
        End Sub
        Public Sub LimpiarErrores(Optional Prefijo As String = "")
            For Each k In Me.Select(Function(x) GetKeyForItem(x)).Where(Function(x) x.StartsWith(If(Prefijo, ""))).ToList
                Remove(k)
            Next
        End Sub
    End Class
End Namespace

Namespace tsWPF.Enumeraciones
    ' Scope of a log entry written with tsUserControl.AñadeLog.
    Public Enum TipoLog
        TodasAplicaciones = 0
    End Enum
End Namespace
