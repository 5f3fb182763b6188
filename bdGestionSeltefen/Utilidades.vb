Imports System.Data.Entity.Core.EntityClient

' Cross-cutting helpers of the data layer: the session, permissions, the server clock, error mails.
Public Module Utilidades
    Public Property dsc As tsl5.Datos.DatosSesionCliente
    Public Property Usuario As String
    Public Property NombreUsuario As String
    ' Mail account (cuentascorreo.Codigo) and address that receive the program's unhandled errors (enumeraciones CONF.EMAILERR).
    Public Const CuentaCorreoErrores As String = "SEG.GENERALES"
    Public Const CodigoEmailErrores As String = "CONF.EMAILERR"

    ' Rights of a user on a permission, given by its Codigo (e.g. "AP.CONTABILIDAD") or by its idPermiso as text
    ' (menus.idPermiso). The user's own authorization row and the one of the user's group (usuarios.idGrupobd)
    ' add up: a right holds if either row grants it. A missing or inactive permission grants nothing.
    Public Function ObtienePermisos(bd As gestionseltefenEntities, CodigoPermiso As String, idUsuario As Integer) As tsWPF.Permisos
        Dim r As New tsWPF.Permisos
        If bd Is Nothing OrElse String.IsNullOrEmpty(CodigoPermiso) Then Return r
        Dim id As Integer
        Dim p As permisos = bd.permisos.FirstOrDefault(Function(x) x.Codigo = CodigoPermiso)
        If p Is Nothing AndAlso Integer.TryParse(CodigoPermiso, id) Then p = bd.permisos.FirstOrDefault(Function(x) x.idPermiso = id)
        If p Is Nothing OrElse Not p.activo Then Return r
        Dim idPermiso = p.idPermiso
        Dim idGrupo = bd.usuarios.Where(Function(u) u.idUsuario = idUsuario).Select(Function(u) CType(u.idGrupobd, Integer?)).FirstOrDefault()
        For Each a In bd.autorizacionesusuarios.Where(Function(x) x.idPermiso = idPermiso AndAlso x.idUsuario = idUsuario).ToList()
            Suma(r, a.PermitirConsultas, a.PermitirNuevos, a.PermitirModificaciones, a.PermitirEliminaciones, a.PermitirImpresiones, a.OtrosPermisos)
        Next
        If idGrupo.HasValue Then
            For Each a In bd.autorizacionesgrupos.Where(Function(x) x.idPermiso = idPermiso AndAlso x.idGrupo = idGrupo.Value).ToList()
                Suma(r, a.PermitirConsultas, a.PermitirNuevos, a.PermitirModificaciones, a.PermitirEliminaciones, a.PermitirImpresiones, a.OtrosPermisos)
            Next
        End If
        Return r
    End Function

    Private Sub Suma(r As tsWPF.Permisos, c As Boolean, n As Boolean, m As Boolean, e As Boolean, i As Boolean, o As Boolean)
        r.Consultar = r.Consultar Or c
        r.Nuevos = r.Nuevos Or n
        r.Modificar = r.Modificar Or m
        r.Eliminar = r.Eliminar Or e
        r.Impresion = r.Impresion Or i
        r.Otros = r.Otros Or o
    End Sub

    Public Function AhoraMysql(bd As gestionseltefenEntities) As Date
        Return bd.ExecuteStoreQuery(Of Date)("SELECT NOW()").First()
    End Function

    ' Queues a mail with the exception (and the screenshot, if any) to the address in enumeraciones CONF.EMAILERR.
    ' It never throws: an error while reporting an error is lost.
    Public Sub GeneraRegistroCorreoExcepcion(ex As Exception, Origen As String, Optional EnviarAlUsuario As Boolean = False, Optional Captura As Byte() = Nothing)
        Try
            Using bd = gestionseltefenEntities.NuevoContexto()
                Dim destino = bd.enumeraciones.Where(Function(x) x.Codigo = CodigoEmailErrores).Select(Function(x) x.ValorAlfabetico1).FirstOrDefault()
                If EnviarAlUsuario AndAlso dsc IsNot Nothing Then
                    Dim idu = dsc.idUsuario
                    Dim e = bd.usuarios.Where(Function(x) x.idUsuario = idu).Select(Function(x) x.email).FirstOrDefault()
                    If Not String.IsNullOrEmpty(e) Then destino = If(String.IsNullOrEmpty(destino), e, destino & ";" & e)
                End If
                If String.IsNullOrEmpty(destino) Then Return
                Dim cuenta = bd.cuentascorreo.FirstOrDefault(Function(x) x.Codigo = CuentaCorreoErrores)
                Dim idFichero As Integer? = Nothing
                If Captura IsNot Nothing AndAlso Captura.Length > 0 Then
                    Dim f As New ficheros With {.NombreFichero = "Captura.jpg", .Descripcion = "Captura de pantalla del error", .Fecha = AhoraMysql(bd), .Fichero = Captura}
                    bd.ficheros.AddObject(f)
                    bd.SaveChanges()
                    idFichero = f.idFichero
                End If
                Dim cuerpo = $"Origen: {Origen}{vbCrLf}Usuario: {Usuario} ({NombreUsuario}){vbCrLf}Equipo: {Environment.MachineName}{vbCrLf}{vbCrLf}{ex}"
                correos.GeneraRegistroCorreo(bd, $"Error en Gestión Seltefen: {ex?.Message}", cuerpo, cuenta, destino, "", "", idFichero, False, "", "")
            End Using
        Catch
        End Try
    End Sub
End Module
