' Shared helpers for the application: common shared state (client configuration and connection
' objects, a temp folder path, a reference to the start window), template lookups by group,
' temporary file names, and queuing SMS messages for receipts. Template lookups read the
' `plantillas` set of the given context and return lightweight `tsWPF.Plantilla` items carrying
' only id and description. Both `EnvioMensajes` overloads share one flow: filter the receipts, ask
' the user for the text in `dxwEnvioSMS`, then add one `mensajes` row per receipt and save them in
' a single `SaveChanges` call.
Imports bdGestionSeltefen
Imports bdGestionSeltefen.Utilidades
Imports System.Data.Objects
Imports System.Data.Objects.SqlClient
Imports System.IO

Public Class Comun
    Inherits tsWPF.Comun
    Friend Shared dcfg As New tsl5.Datos.DatosConfiguracionCliente
    Friend Shared dcn As New tsl5.Datos.DatosConexionCliente
    Friend Shared OtrosParametros As String = ""

    ''' <summary>
    ''' Always ends with a directory separator, so callers can append a file name directly.
    ''' </summary>
    Friend Shared Property RutaTemporal As String = System.IO.Path.Combine(System.IO.Path.GetTempPath(), "GestionSeltefen") & System.IO.Path.DirectorySeparatorChar
    Public Shared dwi As dxwInicio


    ''' <summary>
    ''' Filters by group code and the optional `TipoListado` flag inside the query. Unlike the
    ''' overload below, this one applies no permission check.
    ''' </summary>
    Friend Shared Function ObtienePlantillas(bd As gestionseltefenEntities, Grupo As String, Optional IncluirTipoListado As Boolean = True) As List(Of tsWPF.Plantilla)
        Dim xx = From p In bd.plantillas Where p.enumeraciones.Codigo = Grupo
        Dim xp As New List(Of tsWPF.Plantilla)
        ' Composes a further filter on the same query, so only non-list templates are fetched when
        ' `IncluirTipoListado` is False.
        If Not IncluirTipoListado Then xx = From p In xx Where p.TipoListado = False
        xx.ToList.ForEach(Sub(p As plantillas)
                              Dim plt As New tsWPF.Plantilla
                              plt.idPlantilla = p.idPlantilla
                              plt.Descripcion = p.Descripcion
                              xp.Add(plt)
                          End Sub)
        Return xp
    End Function

    ''' <summary>
    ''' Loads the templates into memory and filters them there. A template is kept only if it has a
    ''' group whose code is in `Grupos`, and either it has no permission or the current user has
    ''' `Impresion` on it.
    ''' </summary>
    Friend Shared Function ObtienePlantillas(bd As gestionseltefenEntities, Grupos As String(), Optional IncluirTipoListado As Boolean = True) As List(Of tsWPF.Plantilla)
        Dim xx As List(Of plantillas)
        If Not IncluirTipoListado Then
            xx = (From p In bd.plantillas Where p.TipoListado = False).ToList
        Else
            xx = (From p In bd.plantillas).ToList
        End If
        Dim xp As New List(Of tsWPF.Plantilla)
        For Each plt In xx
            If plt.idGrupo IsNot Nothing Then
                If Grupos.Contains(plt.enumeraciones.Codigo) Then
                    ' `ObtienePermisos` is called once for each template that carries a
                    ' permission.
                    If plt.idPermiso Is Nothing OrElse ObtienePermisos(bd, plt.permisos.CodigoPermiso, dsc.idUsuario).Impresion Then
                        Dim cp As New tsWPF.Plantilla
                        cp.idPlantilla = plt.idPlantilla
                        cp.Descripcion = plt.Descripcion
                        xp.Add(cp)
                    End If
                End If
            End If
        Next
        Return xp
    End Function

    ''' <summary>
    ''' Obtiene una ruta de fichero temporal aleatoria con la extensión pasada como parámetro. No crea el fichero, sólo verifica que no exista
    ''' </summary>
    Friend Shared Function ObtieneFicheroAleatorio(Extension As String) As String
        Dim NombreCarpeta As String
        Dim NombreCompleto As String
        Dim Incremental As Integer = 0
        Dim NombreTemp As String = "tmp" & If(Extension.StartsWith("."), Extension, "." & Extension)

        Do
            NombreCarpeta = RutaTemporal
            NombreCompleto = NombreCarpeta & "\" & NombreTemp
            Try
                If System.IO.File.Exists(NombreCompleto) Then System.IO.File.Delete(NombreCompleto)
            Catch ex As Exception
                Incremental = Incremental + 1
                ' Runs only when the delete of the base name threw. The counter keeps growing
                ' across iterations, so each pass tries the next suffix.
                NombreCompleto = NombreCarpeta & "\" & System.IO.Path.GetFileNameWithoutExtension(NombreTemp) & Incremental & System.IO.Path.GetExtension(NombreTemp)
            End Try
        Loop While System.IO.File.Exists(NombreCompleto)
        Return NombreCompleto
    End Function

    ''' <summary>
    ''' Sends nothing and saves nothing if the user cancels the dialog. All queued rows go to the
    ''' database in one `SaveChanges`.
    ''' </summary>
    Friend Shared Sub EnvioMensajes(Recibos As List(Of vf_recibosextendidos))
        Dim Bd = gestionseltefenEntities.NuevoContexto(False, False, True, Nothing, True, Nothing)
        ' With VB string comparison, Nothing equals "", so receipts with a null phone are excluded
        ' as well as empty ones.
        Dim xp = (From x In Recibos Where x.TelefonoMovilValido <> "").ToList()
        If xp.Count > 0 Then
            Dim w As New dxwEnvioSMS(xp.Count, "")
            If w.ShowDialog Then
                For Each Rc In xp
                    Bd.mensajes.AddObject(New mensajes() With {.Aplicacion = "RECIBOS",
                                                    .idAplicacion = Rc.idRecibo,
                                                    .Cuenta = "TORVATIX",
                                                    .Destinatario = Rc.TelefonoMovilValido,
                                                    .FechaCreacion = AhoraMysql(Bd),
                                                    .idUsuario = dsc.idUsuario,
                                                    .Mensaje = w._Mensaje})
                Next
                Bd.SaveChanges()
            End If
        Else
            DevExpress.Xpf.Core.DXMessageBox.Show("No hay recibos con teléfonos móviles válidos a los que enviar sms")
        End If
    End Sub

    Friend Shared Sub EnvioMensajes(Recibos As List(Of ve_recibos), EvitarDuplicados As Boolean)
        Dim Bd = gestionseltefenEntities.NuevoContexto(False, False, True, Nothing, True, Nothing)
        Dim Lista As List(Of ve_recibos)
        ' Keeps the first receipt for each distinct phone number. Example: three receipts, two
        ' sharing a phone, give two messages.
        If EvitarDuplicados Then
            Lista = (From x In Recibos Where x.TelefonoMovilValido <> ""
                            Group x By x.TelefonoMovilValido Into Group Select CType(Group.ToList().First(), ve_recibos)).ToList()
        Else
            Lista = (From x In Recibos Where x.TelefonoMovilValido <> "").ToList()
        End If
        If Lista.Count > 0 Then
            Dim w As New dxwEnvioSMS(Lista.Count, "")
            If w.ShowDialog Then
                For Each Rc In Lista
                    Bd.mensajes.AddObject(New mensajes() With {.Aplicacion = "RECIBOS",
                                                    .idAplicacion = Rc.idRecibo,
                                                    .Cuenta = "TORVATIX",
                                                    .Destinatario = Rc.TelefonoMovilValido,
                                                    .FechaCreacion = AhoraMysql(Bd),
                                                    .idUsuario = dsc.idUsuario,
                                                    .Mensaje = w._Mensaje})
                Next
                Bd.SaveChanges()
            End If
        Else
            DevExpress.Xpf.Core.DXMessageBox.Show("No hay recibos con teléfonos móviles válidos a los que enviar sms")
        End If
    End Sub

End Class
