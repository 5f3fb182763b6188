Imports System.Configuration
Imports System.Data.Common
Imports System.Data.Entity.Core.EntityClient
Imports System.Data.Entity.Infrastructure
Imports System.Data.Entity.ModelConfiguration.Conventions
Imports System.Reflection
Imports MySql.Data.MySqlClient

' The program's ObjectContext. The model is EF6 code-first: every entity type that appears as T in a public
' ObjectSet(Of T) property of this class (in any of its Partial files) is mapped to the table or view named
' like the property, which is also the entity-set name.
Partial Public Class gestionseltefenEntities
    Inherits ObjectContext

    Public Const NombreConexion As String = "gestionseltefen"
    Private Shared ReadOnly Modelos As New Concurrent.ConcurrentDictionary(Of String, DbCompiledModel)
    Private Shared ReadOnly Cerrojo As New Object
    Private Shared _CadenaConexion As String

    Public Shared Property bdga As tsl5.Datos.BaseDatos
    Private Shared CadenaSeleccionada As String
    Public Property Aplicacion As Object
    Public Property OtrosDatos As String
    Public Property RegistraLogs As Boolean
    Public Property SoloLectura As Boolean

    Shared Sub New()
        Try
            DbConfiguration.SetConfiguration(New MySql.Data.Entity.MySqlEFConfiguration)
        Catch ex As InvalidOperationException
        End Try
    End Sub

    Public Sub New(conexion As EntityConnection)
        MyBase.New(conexion, True)
        ContextOptions.LazyLoadingEnabled = True
        ContextOptions.ProxyCreationEnabled = True
    End Sub

    ' The connection string the program opens: set here (tests), or the environment variable GESTIONSELTEFEN_BD,
    ' or the connection string named "gestionseltefen" in the program's config file.
    Public Shared Property CadenaConexion As String
        Get
            If Not String.IsNullOrEmpty(_CadenaConexion) Then Return _CadenaConexion
            Dim env = Environment.GetEnvironmentVariable("GESTIONSELTEFEN_BD")
            If Not String.IsNullOrEmpty(env) Then Return env
            Dim cs = ConfigurationManager.ConnectionStrings(NombreConexion)
            If cs Is Nothing Then Throw New ConfigurationErrorsException($"Falta la cadena de conexión '{NombreConexion}' en el fichero de configuración del programa.")
            Return cs.ConnectionString
        End Get
        Set(value As String)
            _CadenaConexion = value
            bdga = Nothing
        End Set
    End Property

    ' Reads the configured database into bdga. There is one configured database, so there is nothing to pick:
    ' FuerzaSeleccion only makes it read the setting again. Its label (bdga.id) is appSettings "gestionseltefen.id".
    Public Shared Function SeleccionaBaseDatos(Optional FuerzaSeleccion As Boolean = False) As tsl5.Datos.BaseDatos
        SyncLock Cerrojo
            If bdga Is Nothing OrElse FuerzaSeleccion Then
                Dim b As New MySqlConnectionStringBuilder(CadenaConexion)
                Dim etiqueta = ConfigurationManager.AppSettings(NombreConexion & ".id")
                If String.IsNullOrEmpty(etiqueta) Then etiqueta = Environment.GetEnvironmentVariable("GESTIONSELTEFEN_BD_ID")
                If String.IsNullOrEmpty(etiqueta) Then etiqueta = b.Database
                bdga = New tsl5.Datos.BaseDatos With {.id = etiqueta, .Servidor = b.Server, .DataBase = b.Database}
                CadenaSeleccionada = b.ConnectionString
                ' A database that does not exist yet is created from the model, with its views and seed data.
                Using ctx = ContextoPara(CadenaSeleccionada)
                    If Not ctx.DatabaseExists() Then CreaBaseDatos(CadenaSeleccionada)
                End Using
            End If
            Return bdga
        End SyncLock
    End Function

    Public Shared Function NuevoContexto(Optional RegistraLogs As Boolean = False, Optional SoloLectura As Boolean = False, Optional CargaDiferida As Boolean = True, Optional Conjuntos As String = Nothing, Optional FuerzaSeleccion As Boolean = False, Optional Aplicacion As Object = Nothing) As gestionseltefenEntities
        SeleccionaBaseDatos(FuerzaSeleccion)
        Dim ctx = ContextoPara(CadenaSeleccionada)
        ctx.RegistraLogs = RegistraLogs
        ctx.SoloLectura = SoloLectura
        ctx.ContextOptions.LazyLoadingEnabled = CargaDiferida
        ctx.Aplicacion = Aplicacion
        Return ctx
    End Function

    ' Context for reports and exports, and for the processes that update what they read (insureds from a workbook, Zurich's bonus, Patria Hispania's receipts,
    ' receipts regularised from a workbook): it saves
    ' unless asked to be read-only.
    Public Shared Function NuevoContextoCN(Optional RegistraLogs As Boolean = False, Optional SoloLectura As Boolean = False, Optional Conjuntos As String = Nothing, Optional FuerzaSeleccion As Boolean = False, Optional Aplicacion As Object = Nothing) As gestionseltefenEntities
        Return NuevoContexto(RegistraLogs, SoloLectura, True, Conjuntos, FuerzaSeleccion, Aplicacion)
    End Function

    ' Context for the given entity sets ("POLIZASSG|ENTIDADES"); the whole model is there anyway.
    Public Shared Function NuevoContextoCE(Conjuntos As String, Optional RegistraLogs As Boolean = False, Optional p3 As Object = Nothing, Optional FuerzaSeleccion As Boolean = False, Optional Aplicacion As Object = Nothing) As gestionseltefenEntities
        Return NuevoContexto(RegistraLogs, False, True, Conjuntos, FuerzaSeleccion, Aplicacion)
    End Function

    Private _SinSeguimiento As Boolean
    Public Property SinSeguimiento As Boolean
        Get
            Return _SinSeguimiento
        End Get
        Set(value As Boolean)
            _SinSeguimiento = value
            If value Then
                For Each p In PropiedadesConjuntos()
                    Dim q = p.GetValue(Me)
                    q.GetType().GetProperty("MergeOption").SetValue(q, MergeOption.NoTracking)
                Next
            End If
        End Set
    End Property

    Private Shared Function Modelo(cadena As String) As DbCompiledModel
        Return Modelos.GetOrAdd(cadena, Function(k)
                                            Using cn As New MySqlConnection(k)
                                                Return CreaModelo(cn).Compile()
                                            End Using
                                        End Function)
    End Function

    Friend Shared Function PropiedadesConjuntos() As List(Of PropertyInfo)
        Return GetType(gestionseltefenEntities).GetProperties(BindingFlags.Public Or BindingFlags.Instance).Where(Function(p) p.PropertyType.IsGenericType AndAlso p.PropertyType.GetGenericTypeDefinition Is GetType(ObjectSet(Of ))).ToList
    End Function

    Friend Shared Function CreaModelo(cn As DbConnection) As DbModel
        Dim mb As New DbModelBuilder(DbModelBuilderVersion.Latest)
        mb.Conventions.Remove(Of PluralizingTableNameConvention)()
        mb.Conventions.Remove(Of PluralizingEntitySetNameConvention)()
        mb.Conventions.Remove(Of OneToManyCascadeDeleteConvention)()
        mb.Conventions.Remove(Of ManyToManyCascadeDeleteConvention)()
        For Each p In PropiedadesConjuntos()
            mb.RegisterEntityType(p.PropertyType.GetGenericArguments(0))
        Next
        ' An entry's lines go with it (the fiscal year screen deletes the old closing and opening entries to generate them again).
        mb.Entity(Of asientos)().HasMany(Function(a) a.apuntes).WithRequired(Function(p) p.asientos).HasForeignKey(Function(p) p.idAsiento).WillCascadeOnDelete(True)
        ' A record deleted from its screen takes the rows that screen keeps as its parts: a receipt its notes (ucRecibo
        ' refuses only a billed one), an entity its relations with others (ucEntidad refuses for policies and claims), a
        ' department its members, a permission its group and user authorisations.
        mb.Entity(Of gestionesrecibos)().HasRequired(Function(g) g.recibos).WithMany(Function(r) r.gestionesrecibos).HasForeignKey(Function(g) g.idRecibo).WillCascadeOnDelete(True)
        mb.Entity(Of entidades)().HasMany(Function(e) e.entidadesrelacionadas).WithRequired(Function(r) r.entidades).HasForeignKey(Function(r) r.idEntidadPadre).WillCascadeOnDelete(True)
        mb.Entity(Of entidades)().HasMany(Function(e) e.entidadesrelacionadas1).WithRequired(Function(r) r.entidades1).HasForeignKey(Function(r) r.idEntidadHijo).WillCascadeOnDelete(True)
        mb.Entity(Of departamentos)().HasMany(Function(d) d.departamentosmiembros).WithRequired(Function(m) m.departamentos).HasForeignKey(Function(m) m.idDepartamento).WillCascadeOnDelete(True)
        mb.Entity(Of permisos)().HasMany(Function(x) x.autorizacionesgrupos).WithRequired(Function(a) a.permisos).HasForeignKey(Function(a) a.idPermiso).WillCascadeOnDelete(True)
        mb.Entity(Of permisos)().HasMany(Function(x) x.autorizacionesusuarios).WithRequired(Function(a) a.permisos).HasForeignKey(Function(a) a.idPermiso).WillCascadeOnDelete(True)
        mb.Types().Configure(Sub(c) c.ToTable(c.ClrType.Name))
        mb.Properties(Of Decimal)().Configure(Sub(c) c.HasPrecision(18, 4))
        mb.Properties(Of String)().Configure(Sub(c) c.IsUnicode(False)) ' varchar in the database character set, not nvarchar (utf8mb3)
        Return mb.Build(cn)
    End Function

    Public Sub GuardarCambios()
        SaveChanges()
    End Sub

    Public Function AhoraMysql() As Date
        Return Utilidades.AhoraMysql(Me)
    End Function

    ' The same through the type, for screens that import gestionseltefenEntities and write AhoraMysql(bd).
    Public Shared Function AhoraMysql(bd As gestionseltefenEntities) As Date
        Return Utilidades.AhoraMysql(bd)
    End Function

    Public Overrides Function SaveChanges(options As System.Data.Entity.Core.Objects.SaveOptions) As Integer
        If SoloLectura Then Throw New InvalidOperationException("Este contexto es de solo lectura.")
        CalculaAlGuardar()
        Dim filas = If(RegistraLogs, bdGestionSeltefen.logs.Pendientes(Me), New List(Of Object))
        If filas.Count = 0 Then
            Dim m = MyBase.SaveChanges(options)
            EnlazaDireccionesPrincipales()
            Return m
        End If
        ' The rows and their logs are saved in one transaction.
        Dim abierta = Connection.State = Data.ConnectionState.Open
        If Not abierta Then Connection.Open()
        Try
            Using t = Connection.BeginTransaction()
                Dim n = MyBase.SaveChanges(options)
                EnlazaDireccionesPrincipales()
                bdGestionSeltefen.logs.Registra(Me, filas)
                t.Commit()
                Return n
            End Using
        Finally
            If Not abierta Then Connection.Close()
        End Try
    End Function

    ' Rolls back a screen's run, begun on this context's connection, and drops the tracked rows from the context, so a
    ' retry reads them as stored.
    Public Sub DeshaceTransaccion(transaccion As DbTransaction)
        transaccion.Rollback()
        Connection.Close()
        For Each entrada In ObjectStateManager.GetObjectStateEntries(EntityState.Added Or EntityState.Modified Or EntityState.Unchanged).Where(Function(x) Not x.IsRelationship).ToList
            Detach(entrada.Entity)
        Next
    End Sub

    ' What the rows carry computed from others, set on each save: a receipt's IBAN check, and an insurer payment's
    ' settlements total and amount to pay (of the payments changed and those whose settlements changed; the settlements
    ' just linked to a payment are in its collection once the changes are detected).
    Private Sub CalculaAlGuardar()
        DetectChanges()
        Dim filas = ObjectStateManager.GetObjectStateEntries(EntityState.Added Or EntityState.Modified).Where(Function(x) Not x.IsRelationship).Select(Function(x) x.Entity).ToList()
        For Each r In filas.OfType(Of recibos)()
            r.IBANCorrecto = tsl5.Bancos.Genericas.IBANCorrecto(r.IBAN)
        Next
        Dim pagos = filas.OfType(Of pagosliquidacionescias)().Concat(filas.OfType(Of liquidacionescompanias)().Select(Function(x) x.pagosliquidacionescias).Where(Function(x) x IsNot Nothing))
        For Each p In pagos.Distinct().ToList()
            Dim l = TryCast(p.liquidacionescompanias, Data.Entity.Core.Objects.DataClasses.EntityCollection(Of liquidacionescompanias))
            If l IsNot Nothing AndAlso Not l.IsLoaded AndAlso ObjectStateManager.GetObjectStateEntry(p).State <> EntityState.Added Then l.Load()
            p.ImporteLiquidaciones = Math.Round(p.liquidacionescompanias.Sum(Function(x) x.Importe), 2, MidpointRounding.AwayFromZero)
            p.ActualizaImportePago()
        Next
    End Sub

    Protected Function Conjunto(Of T As Class)(nombre As String, ByRef campo As ObjectSet(Of T)) As ObjectSet(Of T)
        If campo Is Nothing Then campo = CreateObjectSet(Of T)(nombre)
        Return campo
    End Function

    ' Creates the schema of the model in the database the connection string names (dropping it first if it
    ' exists), then runs the embedded Sql/vistas.sql (the views) and, when asked, Sql/datos.sql (seed data).
    Public Shared Sub CreaBaseDatos(cadena As String, Optional ConDatos As Boolean = True)
        Using ctx = ContextoPara(cadena)
            If ctx.DatabaseExists() Then ctx.DeleteDatabase()
            ctx.CreateDatabase()
        End Using
        Using ctx = ContextoPara(cadena)
            EjecutaScript(ctx, "vistas.sql")
            If ConDatos Then EjecutaScript(ctx, "datos.sql")
        End Using
    End Sub

    Public Shared Function ScriptBaseDatos(cadena As String) As String
        Using ctx = ContextoPara(cadena)
            Return ctx.CreateDatabaseScript()
        End Using
    End Function

    Private Shared Function ContextoPara(cadena As String) As gestionseltefenEntities
        ' The password must survive the first Open: EF opens and closes the store connection more than once.
        cadena = New MySqlConnectionStringBuilder(cadena) With {.PersistSecurityInfo = True}.ConnectionString
        Return Modelo(cadena).CreateObjectContext(Of gestionseltefenEntities)(New MySqlConnection(cadena))
    End Function

    Public Shared Function LeeScript(nombre As String) As String
        Using s = GetType(gestionseltefenEntities).Assembly.GetManifestResourceStream("bdGestionSeltefen.Sql." & nombre)
            If s Is Nothing Then Return ""
            Using r As New IO.StreamReader(s, Text.Encoding.UTF8)
                Return r.ReadToEnd()
            End Using
        End Using
    End Function

    ' Runs a script of statements separated by ";" at line end; "DELIMITER" blocks are honoured.
    Public Shared Sub EjecutaScript(ctx As gestionseltefenEntities, nombre As String)
        Dim sql = LeeScript(nombre)
        If String.IsNullOrWhiteSpace(sql) Then Return
        Dim cn = CType(CType(ctx.Connection, EntityConnection).StoreConnection, MySqlConnection)
        If cn.State <> Data.ConnectionState.Open Then cn.Open()
        Dim s As New MySqlScript(cn, sql)
        s.Execute()
    End Sub
End Class
