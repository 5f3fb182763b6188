' Stand-in for tsl5.bbdd: asks the MySQL server, through the caller's Entity Framework context, for its clock and for the client's address.
Imports System.Reflection

Namespace tsl5.bbdd
    ' tsl5.bbdd is a namespace (reached as bbdd.X, tsbd.X, or unqualified after Imports tsl5.bbdd), so Imports tsl5 alone
    ' does not bring AhoraMysql next to bdGestionSeltefen's own AhoraMysql.
    Public Module FuncionesBBDD
        ' The server's NOW(), so dates stamped by every client come from one clock.
        Public Function AhoraMysql(bd As Object) As Date
            Return ConsultaEscalar(Of Date)(bd, "SELECT NOW()")
        End Function

        ' The client's IP as the server sees it: the host part of USER() ("usuario@host"), converted to utf8mb4 because
        ' MariaDB labels USER() utf8mb3, which MySql.Data 6.9 cannot read.
        Public Function ObtieneIPMysql(bd As Object) As String
            Dim u As String = ConsultaEscalar(Of String)(bd, "SELECT CONVERT(USER() USING utf8mb4)")
            If u Is Nothing Then Return ""
            Dim i = u.LastIndexOf("@"c)
            Return If(i >= 0, u.Substring(i + 1), u)
        End Function

        ' Runs a one-value query through ExecuteStoreQuery(Of T) on an ObjectContext (EF4 System.Data.Objects or EF6),
        ' or Database.SqlQuery on a DbContext, found by reflection so that either Entity Framework serves.
        Private Function ConsultaEscalar(Of T)(bd As Object, sql As String) As T
            If bd Is Nothing Then Throw New ArgumentNullException(NameOf(bd))
            Dim m = bd.GetType().GetMethods(BindingFlags.Public Or BindingFlags.Instance).FirstOrDefault(
                Function(x) x.Name = "ExecuteStoreQuery" AndAlso x.IsGenericMethodDefinition AndAlso x.GetParameters().Length = 2 AndAlso
                    x.GetParameters()(0).ParameterType Is GetType(String) AndAlso x.GetParameters()(1).ParameterType Is GetType(Object()))
            Dim resultado As IEnumerable
            If m IsNot Nothing Then
                resultado = DirectCast(m.MakeGenericMethod(GetType(T)).Invoke(bd, New Object() {sql, New Object() {}}), IEnumerable)
            Else
                Dim pDb = bd.GetType().GetProperty("Database")
                If pDb Is Nothing Then Throw New ArgumentException("El contexto no admite consultas directas al servidor", NameOf(bd))
                Dim db = pDb.GetValue(bd)
                Dim q = db.GetType().GetMethods().First(Function(x) x.Name = "SqlQuery" AndAlso Not x.IsGenericMethod AndAlso x.GetParameters().Length = 3)
                resultado = DirectCast(q.Invoke(db, New Object() {GetType(T), sql, New Object() {}}), IEnumerable)
            End If
            For Each v In resultado
                Return CType(v, T)
            Next
            Return Nothing
        End Function
    End Module

    ' asientos.Tipo: 0 is the ordinary entry that ucDiario and the automatic postings write (1 and 2 are the opening and
    ' closing entries of ucEjercicioContable).
    Public Enum TipoAsiento
        Manual = 0
    End Enum
End Namespace
