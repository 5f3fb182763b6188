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
        Public Enum EstadosAplicacion
            Inicial
            Inicio
            Cargado
            Nuevo
            NuevoRegistro
            Insertar
            Insertando
            Adicion
            Consulta
            Ver
            SoloLectura
            SoloVisualizar
            Edicion
            Edición
            Estándar
            EdicionRegistro
            Editar
            Editando
            Modificar
            Modificando
            Modificacion
            Modificado
            SinModificar
            PorGuardar
            Existe
            Existente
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
            CreacionNuevo
            Datos
            Desconocido
            EN_MODIFICACION
            EnEdicion
            EnModificacion
            EnModoEdicion
            EnProceso
            Hecho
            Ins
            Listando
            Manual
            ModificandoDatos
            ModoNormal
            NORMAL
            Navegando
            NavegandoTabla
            Navegandolista
            NormalSinAyuda
            OK
            Pendiente
            PreparadoSinCambios
            Seleccionando
            Terminado
            Upd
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
