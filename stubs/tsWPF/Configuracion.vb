' Stand-in for tsWPF (the maker's WPF framework): Configuracion, the framework-wide settings the main window sets at start.
Namespace tsWPF
    Public Class Configuracion
        Public Shared Property ModoBusquedaAND As Boolean = True
        Public Shared Property ComportamientoValidacion As DevExpress.Xpf.Editors.Validation.InvalidValueBehavior
        Public Shared Property ModoEventosContextoSavingChanges As ModoContextoSavingChangesEnum = ModoContextoSavingChangesEnum.Todos
        ' Asked when a screen loads whether it works in super-user mode (tsUserControl.ModoSuperUsuario).
        Public Shared Property FuncionModoSuperUsuario As Func(Of tsUserControl, Boolean)
        Public Shared Property ComportamientoGuardar As ComportamientoGuardarEnum = ComportamientoGuardarEnum.Normal
    End Class

    ' Holds the application states of a screen and the main window's dock manager.
    Public Class Comun
        ' A screen's loader (EstableceDCPrincipal) returns the state its record is in, and the screen tests it under
        ' its own name for it: the names of one state are one value. Inicial: nothing loaded yet.
        Public Enum EstadosAplicacion
            Inicial = 0
            ' A new record, not saved yet: Guardar adds it to the screen's table (NombreTablaBase).
            Nuevo = 1
            NuevoRegistro = Nuevo
            CreacionNuevo = Nuevo
            Insertar = Nuevo
            Insertando = Nuevo
            Adicion = Nuevo
            Ins = Nuevo
            ' A stored record (loaded, viewed or edited); a new record is in this state once saved.
            Consulta = 2
            Cargado = Consulta
            Edicion = Consulta
            Edición = Consulta
            EdicionRegistro = Consulta
            Editar = Consulta
            Editando = Consulta
            Modificar = Consulta
            Modificando = Consulta
            Modificacion = Consulta
            Modificado = Consulta
            Existe = Consulta
            Existente = Consulta
            Upd = Consulta
            NORMAL = Consulta
            NormalSinAyuda = Consulta
            SoloVisualizar = Consulta
            SoloLectura = Consulta
            ' States that list and tool screens return and nothing tests.
            Inicio
            Ver
            Estándar
            SinModificar
            PorGuardar
            Buscar
            Filtro
            Navegacion
            listado
            EstadoListado
            Libre
            Todos
            Activo
            Actualizando
            ActualizandoDatos
            AplicacionPrincipal
            Borrando
            BuscandoRegistros
            ConRegistros
            ConsultaLecturaEscritura
            ControlVisible
            Correcto
            Datos
            Desconocido
            EN_MODIFICACION
            EnEdicion
            EnModificacion
            EnModoEdicion
            EnProceso
            Hecho
            Listando
            Manual
            ModificandoDatos
            ModoNormal
            Navegando
            NavegandoTabla
            Navegandolista
            OK
            Pendiente
            PreparadoSinCambios
            Seleccionando
            Terminado
            UsuarioModificando
            UsuarioPuedeTrabajar
            Vacio
            ValidoParaEditar
            nActualizacionAutomatica
        End Enum
        ' Set by the first tab opened in a DocumentGroup; screens reach its DockController through it.
        Public Shared Property dm As DevExpress.Xpf.Docking.DockLayoutManager
    End Class
End Namespace
