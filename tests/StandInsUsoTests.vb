Imports bdGestionSeltefen

' The program's searches as its list screens join the tsWPF search expression to the data layer, on the "BD" schema.
<Collection("BD")>
Public Class StandInsUsoTests
    Private ReadOnly sufijo As String = Guid.NewGuid().ToString("N").Substring(0, 8)

    Public Sub New(bd As BaseDatosPrueba)
    End Sub

    ' ucRecibos.ObtieneRecibos, in the program's culture (es-ES): an amount typed in the search box finds the
    ' receipts of that total (a Double? column) or Consorcio (a Decimal? one).
    <Fact>
    Public Sub Buscar_recibos_por_importe_compara_en_el_tipo_de_la_columna()
        Dim cultura = Threading.Thread.CurrentThread.CurrentCulture
        Threading.Thread.CurrentThread.CurrentCulture = New Globalization.CultureInfo("es-ES")
        Try
            Using bd = gestionseltefenEntities.NuevoContexto()
                Dim tco = bd.enumeraciones.First(Function(e) e.Codigo = "TCO.A").idEnumeracion
                Dim p As New polizassg With {.NumeroPoliza = "P" & sufijo, .FechaEfecto = New Date(2024, 1, 1), .FechaVencimiento = New Date(2025, 1, 1), .FechaModificacion = Now, .idTipoCobro = tco,
                    .agentes = New agentes With {.Codigo = "A" & sufijo, .Nombre = "Agente", .CIF = "B" & sufijo, .IRPF = 15},
                    .companias = New companias With {.Codigo = "C" & sufijo.Substring(0, 4), .Nombre = "Compañía", .FechaAlta = Today},
                    .ramos = New ramos With {.Codigo = "R" & sufijo, .Descripcion = "Ramo"}}
                Dim r As New recibos With {.CodigoRecibo = "R" & sufijo, .NumeroRecibo = "1", .polizassg = p, .agentes = p.agentes, .idTipo = bd.enumeraciones.First(Function(e) e.Codigo = "TRC.E").idEnumeracion,
                    .FechaEfecto = New Date(2024, 1, 1), .FechaVencimiento = New Date(2025, 1, 1), .FechaModificacion = Now, .TotalRecibo = 123.45, .Consorcio = 12.5}
                bd.recibos.AddObject(r)
                bd.SaveChanges()
                For Each c In {({"123,45", "TotalRecibo", 1}), ({"99,5", "TotalRecibo", 0}), ({"12,5", "Consorcio", 1})}
                    Dim vCriterios() As Object = Nothing
                    Dim CamposBusqueda = tsWPF.Utilidades.Varias.GeneraExpresionBusqueda(c(0), Nothing, {c(1)}, {"Tomador", "NumeroPoliza", "Matricula", "CodigoRecibo", "CIFTomador"}, Nothing, vCriterios, Nothing, "and")
                    Assert.Equal(CInt(c(2)), bd.Obtiene_ve_recibos(bd.recibos.Where(Function(x) x.idRecibo = r.idRecibo), CamposBusqueda, vCriterios).Count)
                Next
            End Using
        Finally
            Threading.Thread.CurrentThread.CurrentCulture = cultura
        End Try
    End Sub

    ' ucMensajes.ObtieneMensajes: its numeric search fields are one blank name, which is no field: a number typed
    ' is looked for in the text fields.
    <Fact>
    Public Sub Buscar_mensajes_con_un_campo_numerico_en_blanco_busca_en_los_de_texto()
        Using bd = gestionseltefenEntities.NuevoContexto()
            Dim telefono = (600000000L + New Random().Next(99999999)).ToString
            bd.mensajes.AddObject(New mensajes With {.Aplicacion = "SMS", .Destinatario = telefono, .Mensaje = "Aviso " & sufijo, .FechaCreacion = Now, .FechaEnvio = Now})
            bd.SaveChanges()
            Dim Params(0) As Object
            Dim Exp As String = tsWPF.Utilidades.Varias.GeneraExpresionBusqueda(telefono, {""}, {"Destinatario", "Mensaje", "RespuestaServicio"}, Nothing, Nothing, "and")
            Assert.Equal("Aviso " & sufijo, System.Linq.Dynamic.DynamicQueryable.Where(bd.mensajes, Exp, Params).Single.Mensaje)
        End Using
    End Sub
End Class
