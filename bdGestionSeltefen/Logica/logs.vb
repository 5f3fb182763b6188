Imports System.IO
Imports System.Xml.Serialization

' History of changes, as ucEntidad, ucPolizaSG and ucRecibo read it: a save of a context with RegistraLogs writes a logs
' row for each added or modified entidades, polizassg or recibos row (Tabla = its table in upper case, id = its key), and
' for each entidades row one more with its principal address (Tabla "DIRECCIONES", idRelacionado = the entity's idLog);
' a changed principal address logs its entity. LogXML is the row read back by tsl5.Utilidades.deserializar(LogXML, GetType(T)).
Partial Public Class logs
    Private Shared ReadOnly Tablas As String() = {"entidades", "polizassg", "recibos"}

    ' The rows to log, picked before the save, which forgets what was added or modified.
    Friend Shared Function Pendientes(bd As gestionseltefenEntities) As List(Of Object)
        bd.DetectChanges()
        Return bd.ObjectStateManager.GetObjectStateEntries(EntityState.Added Or EntityState.Modified).
            Where(Function(x) Not x.IsRelationship AndAlso (Tablas.Contains(x.EntitySet.Name) OrElse x.EntitySet.Name = "direcciones")).
            Select(Function(x) x.Entity).ToList()
    End Function

    ' Writes the logs of the rows once saved, when their keys are known.
    ' The snapshot is the state saved (after the change): the history lists the versions the record had.
    Friend Shared Sub Registra(bd As gestionseltefenEntities, filas As List(Of Object))
        If filas.Count = 0 Then Return
        For Each d In filas.OfType(Of direcciones).ToList()
            filas.AddRange(bd.entidades.Where(Function(x) x.idDireccionPrincipal = d.idDireccion).ToList())
        Next
        Dim fecha = Utilidades.AhoraMysql(bd)
        Dim padres = filas.Where(Function(x) Not TypeOf x Is direcciones).Distinct().
            ToDictionary(Function(x) x, Function(x) Nuevo(bd, x, fecha, 0))
        bd.SaveChanges()
        For Each p In padres.Where(Function(x) TypeOf x.Key Is entidades)
            Dim idDireccion = CType(p.Key, entidades).idDireccionPrincipal
            Dim d = bd.direcciones.FirstOrDefault(Function(x) x.idDireccion = idDireccion)
            If d IsNot Nothing Then Nuevo(bd, d, fecha, p.Value.idLog)
        Next
        bd.SaveChanges()
    End Sub

    ' A new row of the row's entity type (not the EF proxy) with its own fields, without its navigation properties.
    Public Shared Function Copia(fila As Object) As Object
        Dim tipo = ObjectContext.GetObjectType(fila.GetType())
        Dim c = Activator.CreateInstance(tipo)
        For Each p In tipo.GetProperties().Where(Function(x) x.CanWrite AndAlso x.GetIndexParameters().Length = 0 AndAlso Not x.IsDefined(GetType(XmlIgnoreAttribute), True))
            p.SetValue(c, p.GetValue(fila))
        Next
        Return c
    End Function

    ' Adds the log of a row; the row is serialized as its entity type (not the EF proxy) without its navigation properties.
    Private Shared Function Nuevo(bd As gestionseltefenEntities, fila As Object, fecha As Date, idRelacionado As Integer) As logs
        Dim e = bd.ObjectStateManager.GetObjectStateEntry(fila)
        Dim tipo = ObjectContext.GetObjectType(fila.GetType())
        Dim instantanea = Copia(fila)
        Dim l As New logs With {.Tabla = e.EntitySet.Name.ToUpper(), .id = CInt(e.EntityKey.EntityKeyValues(0).Value), .idRelacionado = idRelacionado, .Fecha = fecha, .Usuario = Utilidades.Usuario}
        Using ms As New MemoryStream
            Dim x As New XmlSerializer(tipo)
            x.Serialize(ms, instantanea)
            l.LogXML = ms.ToArray()
        End Using
        bd.logs.AddObject(l)
        Return l
    End Function
End Class
